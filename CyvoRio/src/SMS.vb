' Sends one text message through the native SMS API in three steps. SmsOpen yields a handle,
' SmsSendMessage takes a destination address block and the UTF-16 message text from unmanaged
' memory, and SmsClose releases the handle. Both unmanaged blocks are freed at the end of
' SendMessage, after the close attempt.
Option Explicit On
Imports System
Imports System.Runtime.InteropServices
Namespace CyvoRio

	Public Class SMS
	
		''' <summary>
		''' Writes the opened handle through psmshHandle; SendMessage treats a zero return as
		''' success.
		''' </summary>
		<DllImport("sms.dll")> _
		Private Shared Function SmsOpen( _
		   ByVal ptsMessageProtocol As String, _
		   ByVal dwMessageModes As Integer, _
		   ByRef psmshHandle As IntPtr, _
		   ByVal phMessageAvailableEvent As IntPtr) As IntPtr
		End Function

		''' <summary>
		''' Several pointer parameters are declared as Int32, which lets the caller pass 0 for the
		''' service-centre address, validity period and message ID.
		''' </summary>
		<DllImport("sms.dll")> _
		Private Shared Function SmsSendMessage( _
		   ByVal smshHandle As IntPtr, _
		   ByVal psmsaSMSCAddress As Int32, _
		   ByVal psmsaDestinationAddress As IntPtr, _
		   ByVal pstValidityPeriod As Int32, _
		   ByVal pbData As IntPtr, _
		   ByVal dwDataSize As Int32, _
		   ByVal pbProviderSpecificData As Byte(), _
		   ByVal dwProviderSpecificDataSize As Int32, _
		   ByVal smsdeDataEncoding As Int32, _
		   ByVal dwOptions As Int32, _
		   ByVal psmsmidMessageID As Int32) As IntPtr
		End Function

		<DllImport("sms.dll")> _
		Private Shared Function SmsClose(ByVal smshHandle As IntPtr) As IntPtr
		End Function

		''' <summary>
		''' These are the protocol name and mode that SendMessage passes to SmsOpen.
		''' </summary>
		Private Shared SMS_MSGTYPE_TEXT As String = "Microsoft Text SMS Protocol"
		Private Shared SMS_MODE_SEND As Long = &H2
		Private Shared SMS_OPTION_DELIVERY_NONE As Long = &H0
		Private Shared SMS_OPTION_DELIVERY_NO_RETRY As Long = &H1
		Private Shared PS_MESSAGE_OPTION_NONE As Long = &H0

		Private Enum SMS_DATA_ENCODING
			SMSDE_OPTIMAL = 0
			SMSDE_GSM = 1
			SMSDE_UCS2 = 2
		End Enum

		Private Enum PROVIDER_SPECIFIC_REPLACE_OPTION
			PSRO_NONE = 0
			PSRO_REPLACE_TYPE1 = 1
			PSRO_REPLACE_TYPE2 = 2
			PSRO_REPLACE_TYPE3 = 3
			PSRO_REPLACE_TYPE4 = 4
			PSRO_REPLACE_TYPE5 = 5
			PSRO_REPLACE_TYPE6 = 6
			PSRO_REPLACE_TYPE7 = 7
			PSRO_RETURN_CALL = 8
			PSRO_DEPERSONALIZATION = 9
		End Enum

		Public Enum PROVIDER_SPECIFIC_MESSAGE_CLASS
			PS_MESSAGE_CLASS0 = 0
			PS_MESSAGE_CLASS1 = 1
			PS_MESSAGE_CLASS2 = 2
			PS_MESSAGE_CLASS3 = 3
		End Enum

		Private Structure TEXT_PROVIDER_SPECIFIC_DATA
			Public dwMessageOptions As Long
			Public psMessageClass As PROVIDER_SPECIFIC_MESSAGE_CLASS
			Public psReplaceOption As PROVIDER_SPECIFIC_REPLACE_OPTION
		End Structure

		Public Structure MsgSize
			Public MsgSz As Integer
		End Structure

		Public Structure ProviderDataSize
			Public ProvDataSize As Integer
		End Structure

		Public Shared Sub SendMessage(ByVal sPhoneNumber As String, ByVal sMessage As String)
			Dim psMessage As IntPtr = IntPtr.Zero
			Dim smshHandle As IntPtr = IntPtr.Zero
			Dim psmsaDestinationAddress As IntPtr = IntPtr.Zero
			Dim ret As IntPtr
			' VB array bounds are inclusive, so this holds 13 zero bytes, 12 of which are declared
			' to SmsSendMessage.
			Dim pbProviderSpecificData As Byte() = New Byte(12) {}

			Try
				ret = SmsOpen(SMS_MSGTYPE_TEXT, SMS_MODE_SEND, _
			   smshHandle, IntPtr.Zero)
				' A failure here throws before any unmanaged memory is allocated, so both pointers
				' are still IntPtr.Zero when FreeHGlobal runs at the end, which FreeHGlobal
				' accepts.
				If ret.ToInt32 <> 0 Then
					Throw New Exception("Could not open SMS.")
				End If

				' The destination address is a four-byte address type (zero here) followed by the
				' number as UTF-16 in room for 256 characters, so "123" fills 4 + 6 bytes of the
				' 516-byte block and the zero bytes after it end the number.
				Dim addressInfo As Byte() = BitConverter.GetBytes(0)
				Dim number As Byte() = System.Text.Encoding.Unicode.GetBytes(sPhoneNumber)
				' A number longer than 256 UTF-16 characters does not fit, so Array.Copy throws
				' and the catch below reports it.
				Dim bytes As Byte() = New Byte(addressInfo.Length + 2 * 256 - 1) {}
				Array.Copy(addressInfo, 0, bytes, 0, addressInfo.Length)
				Array.Copy(number, 0, bytes, addressInfo.Length, number.Length)
				' The block is copied into unmanaged memory because SmsSendMessage takes the
				' address as a raw pointer.
				psmsaDestinationAddress = Marshal.AllocHGlobal(bytes.Length)
				Marshal.Copy(bytes, 0, psmsaDestinationAddress, bytes.Length)
				' The text is UTF-16, so the size passed is its byte count: "Hi" gives 4 bytes.
				Dim msg As Byte() = System.Text.Encoding.Unicode.GetBytes(sMessage)

				psMessage = Marshal.AllocHGlobal(msg.Length)
				Marshal.Copy(msg, 0, psMessage, msg.Length)

				' Zero is passed for the service-centre address, validity period and message ID
				' parameters.
				ret = SmsSendMessage(smshHandle, 0, psmsaDestinationAddress, 0, psMessage, _
			   msg.Length, pbProviderSpecificData, 12, SMS_DATA_ENCODING.SMSDE_OPTIMAL _
			   , SMS_OPTION_DELIVERY_NONE, 0)
				If ret.ToInt32 <> 0 Then
					Throw New Exception("Could not send SMS.")
				End If

			Catch ex As Exception
				' Errors, including a nonzero SmsOpen or SmsSendMessage result, are only shown to
				' the user and not rethrown, so the caller returns normally whether or not the
				' message went out.
				MessageBox.Show(ex.Message)
			End Try
			' The close runs whether or not sending failed, even when SmsOpen failed and the
			' handle is still IntPtr.Zero; its errors are shown separately.
			Try
				ret = SmsClose(smshHandle)
			Catch ex As Exception
				MessageBox.Show(ex.Message)
			End Try
			' Either block may still be IntPtr.Zero if an earlier step threw.
			Marshal.FreeHGlobal(psmsaDestinationAddress)
			Marshal.FreeHGlobal(psMessage)
		End Sub

	End Class
End Namespace
