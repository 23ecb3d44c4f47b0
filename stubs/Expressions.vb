' Stand-in for the maker's label expression component (FENDEVEXExpressions), which can't be had.
' In an expression, "[FIELD]" stands for the row's value of that field of the table, and "$$NAME"
' for the value under the key NAME in the values given (such as PAGE_NUMBER).
Imports System.Text.RegularExpressions
Imports ESRI.ArcGIS.Geodatabase

Namespace FENDEVEXExpressions

    Public Class FENDEVEXExpressionEvaluator

        Private Shared ReadOnly s_Token As New Regex("\[([^\]]*)\]|\$\$(\w+)")

        ''' <summary>False for an empty expression and for one that names a field the table lacks.</summary>
        Public Function VerifyExpression(ByVal Table As ITable, ByVal Expression As String) As Boolean
            If String.IsNullOrEmpty(Expression) Then Return False
            For Each pToken As Match In s_Token.Matches(Expression)
                If pToken.Groups(1).Success AndAlso Table.FindField(pToken.Groups(1).Value) < 0 Then Return False
            Next
            Return True
        End Function

        ''' <summary>The expression with each field and value put in; an unknown value stays as written.</summary>
        Public Function MakeLabel(ByVal Table As ITable, ByVal Row As IRow, ByVal Expression As String, ByVal Values As Collection) As String
            Return s_Token.Replace(Expression,
                Function(pToken As Match) As String
                    If pToken.Groups(1).Success Then Return CStr(Row.Value(Table.FindField(pToken.Groups(1).Value)))
                    If Values.Contains(pToken.Groups(2).Value) Then Return CStr(Values(pToken.Groups(2).Value))
                    Return pToken.Value
                End Function)
        End Function

        ''' <summary>
        ''' A plain editor: lists the table's fields and the layout fields with their descriptions,
        ''' starts from the expression, and returns the text entered, or "" when cancelled.
        ''' </summary>
        Public Function EditExpression(ByVal Table As ITable, ByVal Expression As String, ByVal LayoutFields As Collection, ByVal LayoutValues As Collection) As String
            Dim sPrompt As String = "Fields:"
            For Each sField As String In Table.Fields
                sPrompt &= " [" & sField & "]"
            Next
            For Each sField As String In LayoutFields
                sPrompt &= vbCrLf & sField & ": " & CStr(LayoutValues(sField))
            Next
            Return InputBox(sPrompt, "Label Expression", Expression)
        End Function

    End Class

End Namespace
