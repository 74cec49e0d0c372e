Imports System.Runtime.InteropServices

Namespace Mapi

    ''' <summary>
    ''' One attached file. Field order matches the Simple MAPI MapiFileDesc struct, so MailMessage
    ''' copies it to unmanaged memory with StructureToPtr.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Class Attachment

        Public reserved As Integer
        Public flags As Integer
        Public position As Integer
        <MarshalAs(UnmanagedType.LPStr)> Public pathName As String
        <MarshalAs(UnmanagedType.LPStr)> Public fileName As String
        Public fileType As IntPtr

    End Class

    Public Class AttachmentCollection
        Inherits CollectionBase
    End Class

End Namespace
