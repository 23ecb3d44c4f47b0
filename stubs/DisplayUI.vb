' Stand-in for ArcObjects' symbol selector dialog (ESRI.ArcGIS.DisplayUI), which comes with ArcMap:
' a plain font dialog for a text symbol.
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports stdole

Namespace ESRI.ArcGIS.DisplayUI

    Public Interface ISymbolSelector
        Function AddSymbol(ByVal Symbol As ISymbol) As Boolean
        Function SelectSymbol(ByVal hWnd As Integer) As Boolean
        Function GetSymbolAt(ByVal Index As Integer) As ISymbol
    End Interface

    Public Class SymbolSelector
        Implements ISymbolSelector

        Private m_pSymbol As ITextSymbol

        ''' <summary>Takes a text symbol to start from; other symbols are refused.</summary>
        Public Function AddSymbol(ByVal Symbol As ISymbol) As Boolean Implements ISymbolSelector.AddSymbol
            m_pSymbol = TryCast(Symbol, ITextSymbol)
            Return m_pSymbol IsNot Nothing
        End Function

        ''' <summary>
        ''' Opens a font dialog on the symbol's font and size. On OK the symbol becomes a copy with
        ''' the font and size chosen, and True is returned.
        ''' </summary>
        Public Function SelectSymbol(ByVal hWnd As Integer) As Boolean Implements ISymbolSelector.SelectSymbol
            Using pDialog As New FontDialog
                pDialog.Font = New System.Drawing.Font(m_pSymbol.Font.Name, CSng(m_pSymbol.Font.Size))
                If pDialog.ShowDialog() <> DialogResult.OK Then Return False
                m_pSymbol = CType(CType(m_pSymbol, IClone).Clone(), ITextSymbol)
                m_pSymbol.Font = New StdFont With {.Name = pDialog.Font.Name, .Size = CDec(pDialog.Font.SizeInPoints)}
                Return True
            End Using
        End Function

        Public Function GetSymbolAt(ByVal Index As Integer) As ISymbol Implements ISymbolSelector.GetSymbolAt
            Return CType(m_pSymbol, ISymbol)
        End Function
    End Class

End Namespace
