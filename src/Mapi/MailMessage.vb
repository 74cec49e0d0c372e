' Sends an e-mail through Simple MAPI from a subject, body, sender, recipient list and attachment
' list held in public fields. CreateEMailMessage copies these into a private MapiMessage and has
' the helper functions build arrays in unmanaged global memory, whose pointers and counts go into
' that message. It then logs on and sends, and on every exit path it logs off and frees those
' blocks. The helpers must run before the send call, because the native side reads only the
' pointers written into the message. A failing MAPI call returns its own code, while an exception
' is shown in a message box and returned as MAPI_E_FAILURE.
Imports System.Runtime.InteropServices

Namespace Mapi

    Public Class MailMessage


        Public subject As String = ""
        Public body As String = ""
        Public sender As EMailAddress = New EMailAddress
        Public destinations As EMailAddressCollection = New EMailAddressCollection
        Public attachments As AttachmentCollection = New AttachmentCollection

        ''' <summary>
        ''' Session handle filled by MAPILogon and passed to MAPISendMail and MAPILogoff; it is zero
        ''' before the first logon.
        ''' </summary>
        Private sessID As IntPtr

        Private Declare Function MAPILogon Lib "MAPI32.DLL" (ByVal UIParam As IntPtr, <MarshalAs(UnmanagedType.LPStr)> ByVal User As String, <MarshalAs(UnmanagedType.LPStr)> ByVal Password As String, ByVal Flags As Integer, ByVal Reserved As Integer, ByRef Session As IntPtr) As Integer
        Private Declare Function MAPILogoff Lib "MAPI32.DLL" (ByVal Session As IntPtr, ByVal UIParam As IntPtr, ByVal Flags As Integer, ByVal Reserved As Integer) As Integer
        ''' <summary>
        ''' Message is a class, so passing it ByVal gives the native function a pointer to its
        ''' marshaled layout.
        ''' </summary>
        Private Declare Function MAPISendMail Lib "MAPI32.DLL" (ByVal Session As IntPtr, ByVal hwnd As IntPtr, ByVal Message As MapiMessage, ByVal Flags As Integer, ByVal Reserved As Integer) As MapiErrorsEnum

        Public Function CreateEMailMessage() As MapiErrorsEnum

            Dim message As New MapiMessage
            Dim ret As MapiErrorsEnum

            Try

                message.subject = subject
                message.noteText = body

                message.originator = AllocSender()
                message.recips = AllocAddresses(destinations, message.recipCount)
                message.files = AllocAttachments(attachments, message.fileCount)

                ' Each attachment gets a position equal to its index, and that position must fall
                ' within the note text, so a body shorter than the attachment count is padded with
                ' spaces; for example, an empty body with three attachments becomes three spaces.
                If (message.noteText.Length < message.fileCount) Then
                    message.noteText &= New String(" "c, message.fileCount - message.noteText.Length)
                End If

                ' Logs on with no profile name or password; a failing code is returned as is, and
                ' the Finally block still runs.
                ret = MAPILogon(IntPtr.Zero, vbNullString, vbNullString, 0, 0, sessID)
                If ret <> MapiErrorsEnum.SUCCESS_SUCCESS Then
                    Return ret
                End If

                ret = MAPISendMail(sessID, IntPtr.Zero, message, 8, 0)
                If ret <> MapiErrorsEnum.SUCCESS_SUCCESS Then
                    Return ret
                End If

            Catch ex As Exception
                MsgBox("Error during create message: " & vbCrLf & ex.Message)
                Return MapiErrorsEnum.MAPI_E_FAILURE

            Finally

                ' Runs on every path, including the early returns; assigning its result to ret
                ' does not change a value that is already being returned.
                ret = MAPILogoff(sessID, IntPtr.Zero, 0, 0)

                ' Only the outer blocks are released, and each pointer is zero when its helper had
                ' nothing to allocate, which is why each one is checked before it is freed.
                If Not message.originator.Equals(IntPtr.Zero) Then
                    Marshal.FreeHGlobal(message.originator)
                End If
                If Not message.recips.Equals(IntPtr.Zero) Then
                    Marshal.FreeHGlobal(message.recips)
                End If
                If Not message.files.Equals(IntPtr.Zero) Then
                    Marshal.FreeHGlobal(message.files)
                End If

            End Try

        End Function

        ''' <summary>
        ''' Returns a pointer to one unmanaged copy of sender, or zero when the address is blank so
        ''' the message has no originator; CreateEMailMessage frees it.
        ''' </summary>
        Private Function AllocSender() As IntPtr

            If sender.address.Trim = "" Then Return IntPtr.Zero

            Dim ptr As IntPtr
            Dim elementSize As Integer

            elementSize = Marshal.SizeOf(GetType(EMailAddress))
            ptr = Marshal.AllocHGlobal(elementSize)

            Marshal.StructureToPtr(sender, ptr, False)
            Return ptr

        End Function

        ''' <summary>
        ''' Lays the addresses out back to back in one global block and reports their number through
        ''' recipCount. The count is reset first, so an empty collection gives a null pointer with a
        ''' zero count. Two addresses of size s take 2*s bytes, at offsets 0 and s.
        ''' </summary>
        Private Function AllocAddresses(ByRef coll As EMailAddressCollection, ByRef recipCount As Integer) As IntPtr

            recipCount = 0

            If coll.Count = 0 Then Return IntPtr.Zero

            Dim ptr As IntPtr
            Dim elementSize As Integer

            elementSize = Marshal.SizeOf(GetType(EMailAddress))
            ptr = Marshal.AllocHGlobal(coll.Count * elementSize)

            ' The address is advanced as a 64-bit integer, so the arithmetic holds for both 32-bit
            ' and 64-bit pointers.
            Dim thePtr As Long = ptr.ToInt64
            For Each a As EMailAddress In coll
                Marshal.StructureToPtr(a, New IntPtr(thePtr), False)
                thePtr += elementSize
            Next
            recipCount = coll.Count
            Return ptr

        End Function

        ''' <summary>
        ''' Same layout as AllocAddresses, but each attachment's position is set to its index (0, 1,
        ''' 2...) before it is copied, which matches the note-text padding in CreateEMailMessage.
        ''' </summary>
        Private Function AllocAttachments(ByRef coll As AttachmentCollection, ByRef Count As Integer) As IntPtr

            Count = 0

            If coll.Count = 0 Then Return IntPtr.Zero

            Dim ptr As IntPtr
            Dim elementSize As Integer

            elementSize = Marshal.SizeOf(GetType(Attachment))
            ptr = Marshal.AllocHGlobal(coll.Count * elementSize)

            Dim thePtr As Long = ptr.ToInt64
            Dim ii As Integer = 0

            For Each a As Attachment In coll
                a.position = ii
                Marshal.StructureToPtr(a, New IntPtr(thePtr), False)
                ii += 1
                thePtr += elementSize
            Next
            Count = coll.Count
            Return ptr

        End Function

        ''' <summary>
        ''' Fields are marshaled in declaration order, so that order must match the native message
        ''' structure; the string fields are passed as ANSI pointers because of their attributes.
        ''' </summary>
        <StructLayoutAttribute(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
        Private Class MapiMessage

            Public reserved As Integer
            <MarshalAs(UnmanagedType.LPStr)> Public subject As String = ""
            <MarshalAs(UnmanagedType.LPStr)> Public noteText As String = ""
            <MarshalAs(UnmanagedType.LPStr)> Public messageType As String
            <MarshalAs(UnmanagedType.LPStr)> Public dateReceived As String = Now.ToString("yyyy/MM/dd hh:mm")
            <MarshalAs(UnmanagedType.LPStr)> Public conversationID As String
            Public flags As Integer
            Public originator As IntPtr
            Public recipCount As Integer
            Public recips As IntPtr
            Public fileCount As Integer
            Public files As IntPtr

        End Class

    End Class


End Namespace
