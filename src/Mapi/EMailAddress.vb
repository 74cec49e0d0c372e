Imports System.Runtime.InteropServices

Namespace Mapi

    ''' <summary>
    ''' One sender or recipient. Field order matches the Simple MAPI MapiRecipDesc struct, so
    ''' MailMessage copies it to unmanaged memory with StructureToPtr.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Class EMailAddress

        Public reserved As Integer
        Public type As EMailAddressTypeEnum
        <MarshalAs(UnmanagedType.LPStr)> Public name As String = ""
        <MarshalAs(UnmanagedType.LPStr)> Public address As String = ""
        Public entryIDSize As Integer
        Public entryID As IntPtr

    End Class

    Public Class EMailAddressCollection
        Inherits CollectionBase

        Public Sub Add(ByVal address As String, ByVal name As String, ByVal type As EMailAddressTypeEnum)
            Dim a As New EMailAddress
            a.address = address
            a.name = name
            a.type = type
            List.Add(a)
        End Sub

    End Class

End Namespace
