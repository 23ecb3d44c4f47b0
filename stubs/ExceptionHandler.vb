' Stand-in for the maker's error dialog (FENDEVEXExceptionHandler), which can't be had: a plain
' message box.
Imports System.Windows.Forms

Namespace FENDEVEXExceptionHandler

    Public Class HandledExceptionManager

        Public Enum UserErrorDefaultButton
            [Default]
        End Enum

        ''' <summary>Shows what happened and the exception's message, with the buttons and icon given.</summary>
        Public Shared Function ShowDialog(ByVal WhatHappened As String, ByVal HowUserAffected As String, ByVal WhatUserCanDo As String, ByVal Exception As Exception,
                                          ByVal Buttons As MessageBoxButtons, ByVal Icon As MessageBoxIcon, ByVal DefaultButton As UserErrorDefaultButton) As DialogResult
            Return MessageBox.Show(WhatHappened & HowUserAffected & WhatUserCanDo & Exception.Message, "Error", Buttons, Icon)
        End Function

    End Class

End Namespace
