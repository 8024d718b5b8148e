' Stand-in for the host program: its connection, holding the GRCurrency table (each row with its
' own GRCurValue table of dated rates) and the options in memory, and a console callback for its
' dialogs.

''' <summary>
''' The host's connection, and its Parent, which opens the tables.
''' </summary>
Public Class SAFHost
    Implements ISAFConnect, ISAFApplication

    Public ReadOnly Tables As New Dictionary(Of String, SAFTable)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>Keyed by section and name, as "GRCurrency.BaseCurrency".</summary>
    Public ReadOnly Options As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    Public ReadOnly UserOptions As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Reads the host's data from a text file, an entry a line, words split by spaces:
    ''' "BaseCurrency ID", "ImportMissingRates True", "RFixedRate True" (GRCurrency has that field,
    ''' before the currencies), "Currency ID Code FixedRate DivThreshold" and
    ''' "Rate Code ChangeDate ConversionRate RConversionRate". Lines starting with # are comments.
    ''' </summary>
    Public Shared Function Load(FileName As String) As SAFHost
        Dim host As New SAFHost
        Dim currencies As New SAFTable("ID", "Code", "FixedRate", "DivThreshold", "GRCurValue")
        host.Tables.Add("GRCurrency", currencies)
        For Each line As String In File.ReadAllLines(FileName)
            Dim w() As String = line.Split(" "c, StringSplitOptions.RemoveEmptyEntries)
            If w.Length = 0 OrElse w(0).StartsWith("#") Then Continue For
            Select Case w(0)
                Case "BaseCurrency" : host.Options("GRCurrency.BaseCurrency") = w(1)
                Case "ImportMissingRates" : host.UserOptions("GRCurrency.ImportMissingRates") = CBool(w(1))
                Case "RFixedRate" : If CBool(w(1)) Then currencies.FieldNames.Add("RFixedRate")
                Case "Currency"
                    currencies.AddNew()
                    currencies.Field("ID") = CInt(w(1))
                    currencies.Field("Code") = w(2)
                    currencies.Field("FixedRate") = Val(w(3))
                    currencies.Field("DivThreshold") = Val(w(4))
                    currencies.Field("GRCurValue") = New SAFTable("ChangeDate", "ConversionRate", "RConversionRate")
                    currencies.Update()
                Case "Rate"
                    currencies.Find("Code = '" & w(1) & "'", SAFFindDirectionEnum.SAFFindFirst)
                    Dim rates As SAFTable = currencies.Field("GRCurValue")
                    rates.AddNew()
                    rates.Field("ChangeDate") = CDate(w(2))
                    rates.Field("ConversionRate") = Val(w(3))
                    rates.Field("RConversionRate") = Val(w(4))
                    rates.Update()
            End Select
        Next
        Return host
    End Function

    Public ReadOnly Property UserID As Integer Implements ISAFConnect.UserID
        Get
            Return 1
        End Get
    End Property

    Public ReadOnly Property Parent As ISAFApplication Implements ISAFConnect.Parent
        Get
            Return Me
        End Get
    End Property

    Public Function GetUserOption(UserID As Integer, Section As String, Name As String, DefaultValue As Object) As Object Implements ISAFConnect.GetUserOption
        Return If(UserOptions.ContainsKey(Name), UserOptions(Name), DefaultValue)
    End Function

    Public Function GetOption(ID As Integer, Section As String, Name As String) As Object Implements ISAFConnect.GetOption
        Return If(Options.ContainsKey(Section & "." & Name), Options(Section & "." & Name), "")
    End Function

    ''' <summary>
    ''' "FieldExists" answers whether the table TableName has the field fieldName.
    ''' </summary>
    Public Function Execute(Command As String, Params As ISAFParams) As Object Implements ISAFConnect.Execute
        If Command <> "FieldExists" Then Return Nothing
        Return Tables(Params.Item("TableName").Value).FieldNames.Contains(Params.Item("fieldName").Value, StringComparer.OrdinalIgnoreCase)
    End Function

    Public Function newISAFParams() As ISAFParams Implements ISAFApplication.newISAFParams
        Return New SAFParams
    End Function

    ''' <summary>
    ''' The table's rows that match Filter, all where it is empty, in their stored order.
    ''' </summary>
    Public Function InitObject(ObjectName As String, OrderBy As String, Filter As String, FieldList As String, RecordSetType As SAFRecordSetType) As ISAFObject Implements ISAFApplication.InitObject
        Return Tables(ObjectName).View(Filter)
    End Function
End Class

''' <summary>
''' A table of rows in memory, positioned on one row at a time.
''' </summary>
Public Class SAFTable
    Implements ISAFObject

    Public ReadOnly FieldNames As List(Of String)
    Public ReadOnly Rows As New List(Of Dictionary(Of String, Object))
    Private mRow As Dictionary(Of String, Object)

    Public Sub New(ParamArray FieldNames() As String)
        Me.FieldNames = New List(Of String)(FieldNames)
    End Sub

    ''' <summary>
    ''' A table over the same rows, those that match Filter, positioned on the first.
    ''' </summary>
    Public Function View(Filter As String) As SAFTable
        Dim result As New SAFTable(FieldNames.ToArray())
        result.Rows.AddRange(Rows.Where(Function(row) Filter = "" OrElse Matches(row, Filter)))
        result.mRow = result.Rows.FirstOrDefault()
        Return result
    End Function

    Public Function Find(Criteria As String, Direction As SAFFindDirectionEnum) As Boolean Implements ISAFObject.Find
        mRow = Rows.Find(Function(row) Matches(row, Criteria))
        Return mRow IsNot Nothing
    End Function

    ''' <summary>
    ''' Criteria are "Field = value": a quoted text ('USD', a quote doubled within), a date as
    ''' SQLDate writes it, or a number.
    ''' </summary>
    Private Shared Function Matches(Row As Dictionary(Of String, Object), Criteria As String) As Boolean
        Dim parts() As String = Criteria.Split("="c, 2)
        Dim value As Object = Row(parts(0).Trim())
        Dim literal As String = parts(1).Trim()
        If literal.StartsWith("'") Then literal = literal.Substring(1, literal.Length - 2).Replace("''", "'")
        If TypeOf value Is Date Then Return CDate(value) = Date.Parse(literal, CultureInfo.InvariantCulture)
        Return String.Equals(Convert.ToString(value, CultureInfo.InvariantCulture), literal, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Property Field(Name As String) As Object Implements ISAFObject.Field
        Get
            Return mRow(Name)
        End Get
        Set(value As Object)
            mRow(Name) = value
        End Set
    End Property

    Public Sub let_Field(Name As String, Value As Object) Implements ISAFObject.let_Field
        Field(Name) = Value
    End Sub

    ''' <summary>
    ''' Starts a row with every field empty, which Update stores.
    ''' </summary>
    Public Sub AddNew() Implements ISAFObject.AddNew
        mRow = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        For Each name As String In FieldNames
            mRow(name) = Nothing
        Next
    End Sub

    Public Sub Update() Implements ISAFObject.Update
        If Not Rows.Contains(mRow) Then Rows.Add(mRow)
    End Sub

    Public ReadOnly Property EOF As Boolean Implements ISAFObject.EOF
        Get
            Return mRow Is Nothing
        End Get
    End Property
End Class

''' <summary>
''' The host's dialogs on the console.
''' </summary>
Public Class ConsoleCallback
    Implements ISAFCallback

    Public Function Notify(ID As Integer, Action As enuSAFNotifies, Optional Text As String = "", Optional Value As Integer = 0) As Boolean Implements ISAFCallback.Notify
        Return True
    End Function

    ''' <summary>
    ''' Writes the prompt. Yes/No buttons read y or n; anything else, or the end of input, is No.
    ''' </summary>
    Public Function MsgBox(ID As Integer, Prompt As String, Buttons As SAFMsgBoxStyle) As MsgBoxResult Implements ISAFCallback.MsgBox
        Console.WriteLine(Prompt)
        If (Buttons And 7) <> SAFMsgBoxStyle.YesNo Then Return MsgBoxResult.Ok
        Console.Write("(y/n) ")
        Dim answer As String = Console.ReadLine()
        If answer IsNot Nothing AndAlso answer.Trim().StartsWith("y", StringComparison.OrdinalIgnoreCase) Then Return MsgBoxResult.Yes
        Return MsgBoxResult.No
    End Function

    ''' <summary>
    ''' Shows each parameter with its value and reads a new one: an empty line keeps it, and the
    ''' end of input cancels.
    ''' </summary>
    Public Function InputBox(ID As Integer, Params As ISAFParams, Buttons As SAFMsgBoxStyle) As Boolean Implements ISAFCallback.InputBox
        For Each name As String In Params.Names
            Dim value As Object = Params.Item(name).Value
            Console.Write(name & " [" & If(TypeOf value Is Date, Format(value, "yyyy-MM-dd"), value) & "]: ")
            Dim line As String = Console.ReadLine()
            If line Is Nothing Then Return False
            If line.Trim() <> "" Then Params.Item(name).Value = line.Trim()
        Next
        Return True
    End Function
End Class
