' Places a voice call through the native PhoneMakeCall function. The number is copied into
' unmanaged UTF-16 memory, and its pointer and a flag go into a PhoneMakeCallInfo block. The
' memory is freed after the call returns.
Option Explicit On 

Imports System
Imports System.Runtime.InteropServices

Namespace CyvoRio
Public Class Phone

	Private Declare Function PhoneMakeCall Lib "phone.dll" (ByRef ppmci As PhoneMakeCallInfo) As IntPtr
	Private Structure PhoneMakeCallInfo
		Public cbSize As Int32
		Public dwFlags As Int32
		Public pszDestAddress As System.IntPtr
		Public pszAppName As System.IntPtr
		Public pszCalledParty As System.IntPtr
		Public pszComment As System.IntPtr
	End Structure

	Private Shared PMCF_DEFAULT As Integer = &H1
	Private Shared PMCF_PROMPTBEFORECALLING As Integer = &H2
	Private Shared MCF_PROMPTBEFORECALLING As Integer = &H2

	Public Shared Sub MakeCall(ByVal PhoneNumber As String)
		MakeCall(PhoneNumber, False)
	End Sub


	Public Shared Sub MakeCall(ByVal PhoneNumber As String, ByVal PromptBeforeCall As Boolean)
		Dim pmc As New PhoneMakeCallInfo
		Dim pNumber As IntPtr
		PhoneNumber.Insert(PhoneNumber.Length, " ")

		pmc.cbSize = Marshal.SizeOf(pmc)
		pNumber = Marshal.StringToHGlobalUni(PhoneNumber)
		pmc.pszDestAddress = pNumber
		' True selects flag &H2 and False selects &H1, so the single-argument overload always uses
		' &H1.
		If (PromptBeforeCall = True) Then
			pmc.dwFlags = PMCF_PROMPTBEFORECALLING
		Else
			pmc.dwFlags = PMCF_DEFAULT
		End If
		PhoneMakeCall(pmc)
		' The number buffer is released only after PhoneMakeCall returns, because pszDestAddress
		' points into it until then.
		Marshal.FreeHGlobal(pNumber)
	End Sub
End Class
End Namespace
