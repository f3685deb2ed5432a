Imports System.Drawing.Text
Imports System.Runtime.InteropServices

Module CustomFont
    ' Custom Font NOT part of Framework. You need call this to load it.
    ' Private Fonts will be STORED in THIS variable of type PrivateFontCollection.
    ' NOTE: the private fonts loaded SHOULD be the only Instance refered until
    ' you unload Fonts by calling Dispose() on pfc (PrivateFontCollection)
    Private _pfcAnonymous As PrivateFontCollection = Nothing
    ' Return Font Instance, or Nothing if the font name is not known
    Public ReadOnly Property GetInstance(ByVal Size As Single, _
                                          ByVal style As System.Drawing.FontStyle, _
                                          ByVal fontname As String) As Font
        Get
            Select Case fontname
                Case "AnonymousPro"

                    ' The font data is loaded on first request only; the collection then lives for
                    ' the whole process and must outlive every Font made from it.
                    If (_pfcAnonymous Is Nothing) Then LoadFont(fontname)
                    ' Each call returns a new Font, which the caller owns and should dispose.
                    ' libgdiplus (Mono) cannot measure a font of a private collection; there the
                    ' installed family of the same name stands in.
                    Return New Font(If(Type.GetType("Mono.Runtime") Is Nothing, _pfcAnonymous.Families(0), New FontFamily(_pfcAnonymous.Families(0).Name)), Size, style)
                Case Else : Return Nothing
            End Select
        End Get
    End Property
    ' Dynamic Loading
    Private Sub LoadFont(ByVal fontname)
        Try
            If fontname = "AnonymousPro" Then
                ' AddMemoryFont takes an unmanaged pointer, so the resource bytes are copied into
                ' CoTaskMem first.
                _pfcAnonymous = New PrivateFontCollection
                ' Allocate Memory for our font
                Dim fntMem As IntPtr = _
                 Marshal.AllocCoTaskMem(My.Resources.AnonymousPro_Bold.Length)
                ' Copy Font Data
                Marshal.Copy(My.Resources.AnonymousPro_Bold, 0, fntMem, _
                 My.Resources.AnonymousPro_Bold.Length)
                ' Add Memory Font to our FontCollection - this is PRIVATE font supported on XP and above
                _pfcAnonymous.AddMemoryFont(fntMem, My.Resources.AnonymousPro_Bold.Length)
                ' Free Memory allocated for font
                Marshal.FreeCoTaskMem(fntMem)
            End If

        Catch ex As Exception
            ' Load errors are only shown to the user, not rethrown.
            MsgBox("error loading font")
        End Try

    End Sub

End Module
