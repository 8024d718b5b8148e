' Stand-in for the host program's helper libraries that the plug-in calls: the VB6 helper, the
' server functions and the import messages dialog.

Namespace Mellaria.SAF.VB6Helper
    Public Class VB6Helper
        Public Shared Function CreateParams6() As ISAFParams
            Return New SAFParams
        End Function

        ''' <summary>
        ''' VB6's Format: date parts may be written in capitals ("YYYY-MM-DD"), and a number format
        ''' ending in "." keeps the locale's decimal separator, which .NET drops.
        ''' </summary>
        Public Shared Function Vb6Format(Value As Object, Style As String) As String
            If TypeOf Value Is Date Then Return CDate(Value).ToString(Style.Replace("Y", "y").Replace("D", "d"))
            If Style.EndsWith(".") Then Return CDbl(Value).ToString(Style.TrimEnd("."c)) & CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
            Return CDbl(Value).ToString(Style)
        End Function
    End Class
End Namespace

Namespace ServFunctions
    Public Class SAFServFunctions
        ''' <summary>
        ''' Path names a parameter and those under it: {"BeginDate"} is that parameter's value,
        ''' {"BeginDate", "DateFormat"} the value under it. A missing parameter gives Nothing.
        ''' </summary>
        Public Shared Function get_ParamsValue(Params As ISAFParams, Path As String()) As Object
            For Each name As String In Path
                If Not Params.Exists(name) Then Return Nothing
                Params = Params.Item(name)
            Next
            Return Params.Value
        End Function

        ''' <summary>
        ''' Sets the value at Path, adding the parameters that are missing.
        ''' </summary>
        Public Shared Sub set_ParamsValue(Params As ISAFParams, Path As String(), Value As Object)
            For Each name As String In Path
                Params = Params.Item(name)
            Next
            Params.Value = Value
        End Sub

        Public Shared Function Round(Value As Double, Digits As Integer) As Double
            Return Math.Round(Value, Digits, MidpointRounding.AwayFromZero)
        End Function

        ''' <summary>
        ''' A date literal for a query, as '2026-12-15'. The plug-in passes both flags False, and
        ''' this stand-in writes that one form.
        ''' </summary>
        Public Shared Function SQLDate(Value As Date, WithTime As Boolean, ForAccess As Boolean) As String
            Return "'" & Value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & "'"
        End Function
    End Class
End Namespace

Namespace Mellaria.SAF.SAFCompNET
    ''' <summary>
    ''' The host's messages dialog, shown here on standard output.
    ''' </summary>
    Public Class frmImpMessagesBase
        Implements IDisposable

        Public Property Messages As String

        Public Sub ShowDialog()
            Console.WriteLine(Messages)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
