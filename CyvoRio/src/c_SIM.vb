' Reads the device's own phone number and the service provider name from native SMS and SIM
' functions. GetPhoneNumber lets SmsGetPhoneNumber fill an unmanaged block, then splits it into an
' address type and a UTF-16 number. GetServiceProvider opens a SIM handle, asks SimGetRecordInfo
' for the size and type of record &H6F46, and reads it with SimReadRecord. It keeps only bytes in
' a printable range and deinitializes the handle on each checked failure and on success.
Option Explicit On 

Imports Microsoft.VisualBasic
Imports System
Imports System.Runtime.InteropServices
Imports System.Text

Namespace CyvoRio
''' <summary>
''' This is the result of GetPhoneNumber: the type read from the block's first four bytes and the
''' characters that follow them.
''' </summary>
Public Structure PhoneAddress
	Public AddressType As SMS_ADDRESS_TYPE
	Public Address As Char()
End Structure

Public Enum SMS_ADDRESS_TYPE
	SMSAT_UNKNOWN = 0
	SMSAT_INTERNATIONAL = 1
	SMSAT_NATIONAL = 2
	SMSAT_NETWORKSPECIFIC = 3
	SMSAT_SUBSCRIBER = 4
	SMSAT_ALPHANUMERIC = 5
	SMSAT_ABBREVIATED = 6
End Enum


Public Class Sim
	<DllImport("sms.dll")> _
	Private Shared Function SmsGetPhoneNumber(ByVal psmsaAddress As System.IntPtr) As System.IntPtr
	End Function

	<DllImport("cellcore.dll")> _
	Private Shared Function SimInitialize(ByVal dwFlags As System.IntPtr, ByVal lpfnCallBack As System.IntPtr, _
		 ByVal dwParam As System.IntPtr, _
		ByRef lphSim As System.IntPtr) As System.IntPtr
	End Function

	<DllImport("cellcore.dll")> _
	Private Shared Function SimGetRecordInfo(ByVal hSim As System.IntPtr, ByVal dwAddress As System.IntPtr, _
	ByRef lpSimRecordInfo As SimRecord) As System.IntPtr
	End Function

	<DllImport("cellcore.dll")> _
	Private Shared Function SimReadRecord(ByVal hSim As System.IntPtr, ByVal dwAddress As System.IntPtr, _
	 ByVal dwRecordType As System.IntPtr, _
	ByVal dwIndex As System.IntPtr, ByVal lpData() As Byte, _
	 ByVal dwBufferSize As System.IntPtr, _
	ByRef lpdwBytesRead As System.IntPtr) As System.IntPtr
	End Function

	<DllImport("cellcore.dll")> _
	Private Shared Function SimDeinitialize(ByVal hSim As System.IntPtr) As System.IntPtr
	End Function

	''' <summary>
	''' cbSize is set from the marshalled size before SimGetRecordInfo fills the structure; dwSize
	''' and dwRecordType then drive SimReadRecord.
	''' </summary>
	Public Structure SimRecord
		Public cbSize As IntPtr
		Public dwParams As IntPtr
		Public dwRecordType As IntPtr
		Public dwItemCount As IntPtr
		Public dwSize As IntPtr
	End Structure

	Private Shared SERVICE_PROVIDER As Long = &H6F46


	Public Shared Function GetPhoneNumber() As PhoneAddress
		Dim phone As PhoneAddress
		' New Byte(512) holds 513 bytes, and only its length is used, to size the unmanaged block.
		Dim PhoneNumberByteArr As Byte() = New Byte(512) {}
		Dim PhonePointer As System.IntPtr = Marshal.AllocHGlobal(PhoneNumberByteArr.Length)
		Dim returnVal As System.IntPtr = IntPtr.Zero
		Try
			returnVal = SmsGetPhoneNumber(PhonePointer)
		Catch ex As Exception
			' The error is shown and then rethrown unchanged to the caller.
			MessageBox.Show(ex.Message)
			Throw
		End Try
		' A nonzero result throws before the type or number is read.
		If returnVal.ToInt32 <> 0 Then
			Throw New Exception("Could not get phone number from SIM")
		End If
		phone.AddressType = CType(Marshal.ReadInt32(PhonePointer), SMS_ADDRESS_TYPE)
		' The number text starts right after the four-byte address type, so it is read from a
		' pointer past it, and the block is freed from its own start.
		Dim NumberPointer As System.IntPtr = CType(Marshal.SizeOf(GetType(Int32)) + PhonePointer.ToInt64, System.IntPtr)
		' PtrToStringUni reads up to the first zero character.
		phone.Address = Marshal.PtrToStringUni(NumberPointer)
		Marshal.FreeHGlobal(PhonePointer)
		Return phone
	End Function

	Public Shared Function GetServiceProvider() As String
		Dim hSim As IntPtr = IntPtr.Zero
		' A nonzero result means no handle was opened, so nothing is deinitialized on this path.
		Dim ret As IntPtr = SimInitialize(IntPtr.Zero, Nothing, IntPtr.Zero, hSim)
		If ret.ToInt32 <> 0 Then
			Throw New Exception("Could not initialize SMS.")
		End If
		Dim sProvider As SimRecord
		sProvider.cbSize = CType(Marshal.SizeOf(sProvider), IntPtr)

		ret = SimGetRecordInfo(hSim, CType(SERVICE_PROVIDER, IntPtr), _
	 sProvider)
		If ret.ToInt32 <> 0 Then
			SimDeinitialize(hSim)
			Throw New Exception("Could not read service provider info from SMS.")
		End If
		' New Byte(dwSize + 1) gives dwSize + 2 bytes, and that whole length is passed as the
		' buffer size.
		Dim bProvider As Byte() = New Byte(sProvider.dwSize.ToInt32 + 1) {}
		Dim nProviderSize As IntPtr = IntPtr.Zero

		ret = SimReadRecord(hSim, CType(SERVICE_PROVIDER, IntPtr), _
   sProvider.dwRecordType, IntPtr.Zero, bProvider, bProvider.Length, nProviderSize)

		If ret.ToInt32 <> 0 Then
			SimDeinitialize(hSim)
			Throw New Exception("Could not read service provider  from SMS.")
		End If
		Dim bProviderTrimmed As Byte() = New Byte(nProviderSize.ToInt32) {}
		Dim counter As Integer = 0
		Dim j As Integer
		For j = 0 To nProviderSize.ToInt32
			' Only bytes from &H14 to &H7C are kept, and counter counts them: read bytes 41 FF 42
			' 00 give "AB".
			If bProvider(j) > &H13 And bProvider(j) < &H7D Then
				bProviderTrimmed(counter) = bProvider(j)
				counter += 1
			End If
		Next
		' The handle is released before the decoded string is returned.
		SimDeinitialize(hSim)
		Return Encoding.ASCII.GetString(bProviderTrimmed, 0, counter)
	End Function

End Class
End Namespace
