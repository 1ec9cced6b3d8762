' Stand-in for the host program's outer data sources (namespace Foxtable): with no Jet
' provider here, a data source is the DataSet XML file named in its connection string, with
' the extension .xml. Every stored table keys its rows on _Identify. Also the host's message and
' input dialogs (Dialogs), and chs2py, the pinyin converter GetPY calls, which reads Unihan's
' Mandarin readings that Debian's unicode-data installs.
Namespace Foxtable

    Public NotInheritable Class DataStore
        Private Shared ReadOnly _sources As New Dictionary(Of String, Data.DataSet)(StringComparer.OrdinalIgnoreCase)
        Private Shared ReadOnly _files As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>The .xml file that stands for the data source file a connection string names.</summary>
        Public Shared Function FileOf(connectionString As String) As String
            Dim source = Text.RegularExpressions.Regex.Match(connectionString, "Data Source=([^;]+)", Text.RegularExpressions.RegexOptions.IgnoreCase)
            If Not source.Success Then Throw New ArgumentException("No data source in " & connectionString)
            Dim file = source.Groups(1).Value.Trim().Replace("\"c, IO.Path.DirectorySeparatorChar)
            Return IO.Path.ChangeExtension(IO.Path.Combine(Host.ProjectPath, file), ".xml")
        End Function

        ''' <summary>Opens a data source and returns its tables.</summary>
        Public Shared Function Open(name As String, connectionString As String) As Data.DataSet
            Dim file As String = FileOf(connectionString)
            Dim dataSet As New Data.DataSet(name)
            dataSet.ReadXml(file, Data.XmlReadMode.ReadSchema)
            dataSet.AcceptChanges()
            _sources(name) = dataSet
            _files(name) = file
            Return dataSet
        End Function

        ''' <summary>Runs "select * from {table} [where filter]" on a data source.</summary>
        Public Shared Function Query(sourceName As String, sql As String) As DataTable
            Dim parts = Text.RegularExpressions.Regex.Match(sql, "^\s*select\s+\*\s+from\s+\{([^}]+)\}(?:\s+where\s+(.+))?\s*$", Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.Singleline)
            If Not parts.Success Then Throw New NotSupportedException("Only select * from {table} is run: " & sql)
            Dim stored = _sources(sourceName).Tables(parts.Groups(1).Value)
            Dim result = stored.Clone()
            For Each row In stored.Select(parts.Groups(2).Value)
                result.ImportRow(row)
            Next
            Return New DataTable(result)
        End Function

        ''' <summary>Writes one changed row of a table into its store, and the store to its file.</summary>
        Friend Shared Sub Write(table As DataTable, row As Data.DataRow)
            Dim store = table.Store
            If row.RowState = Data.DataRowState.Deleted Then
                Dim stored = store.Rows.Find(row("_Identify", Data.DataRowVersion.Original))
                If stored IsNot Nothing Then stored.Delete()
            Else
                Dim stored = If(IsDBNull(row("_Identify")), Nothing, store.Rows.Find(row("_Identify")))
                If stored Is Nothing Then
                    stored = store.NewRow()
                    For Each column As Data.DataColumn In row.Table.Columns
                        If column.ColumnName <> "_Identify" Then stored(column.ColumnName) = row(column)
                    Next
                    store.Rows.Add(stored)
                    row("_Identify") = stored("_Identify")
                Else
                    stored.ItemArray = row.ItemArray
                End If
            End If
            store.AcceptChanges()
            store.DataSet.WriteXml(_files(store.DataSet.DataSetName), Data.XmlWriteMode.WriteSchema)
        End Sub
    End Class

    ''' <summary>The host's small input dialogs; a run or test may answer them instead.</summary>
    Public NotInheritable Class Dialogs
        ''' <summary>Answers for the next dialogs, in order; Nothing in the queue cancels one.</summary>
        Public Shared ReadOnly Answers As New Queue(Of String)

        ''' <summary>The text of every message box shown while Watch runs, in order.</summary>
        Public Shared ReadOnly Shown As New List(Of String)
        Private Shared _timer As Windows.Forms.Timer

        ''' <summary>Answers the message boxes that come up on this thread: each is recorded in Shown and
        ''' closed with the button named by the next answer ("Yes", "No", ...), or its first button.</summary>
        Public Shared Sub Watch()
            If _timer IsNot Nothing Then Return
            _timer = New Windows.Forms.Timer() With {.Interval = 50}
            AddHandler _timer.Tick, Sub() AnswerOpenMessageBox()
            _timer.Start()
        End Sub

        Private Shared Sub AnswerOpenMessageBox()
            For Each form As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).ToList()
                Dim textField = form.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                If textField Is Nothing AndAlso form.Visible Then PathDialogs.Answer(form)
                If textField Is Nothing OrElse Not form.Visible Then Continue For
                Shown.Add(CStr(textField.GetValue(form)))
                Dim buttons = form.Controls.OfType(Of Windows.Forms.Button)().ToList()
                Dim wanted As String = If(Answers.Count > 0, Answers.Dequeue(), Nothing)
                Dim button = If(buttons.FirstOrDefault(Function(b) b.Text.Replace("&", "") = wanted), buttons.FirstOrDefault())
                button?.PerformClick()
            Next
        End Sub

        ''' <summary>Shows an input dialog; a queued answer fills it, and while Watch runs an unanswered one is cancelled.</summary>
        Public Shared Function Ask(title As String, prompt As String, value As String, password As Boolean) As String
            If Answers.Count > 0 OrElse _timer IsNot Nothing Then
                Dim answer = If(Answers.Count > 0, Answers.Dequeue(), Nothing)
                Shown.Add(prompt & " <- " & If(answer, "(cancelled)"))
                Return answer
            End If
            Using form As New Windows.Forms.Form() With {.Text = title, .Width = 320, .Height = 140, .StartPosition = Windows.Forms.FormStartPosition.CenterScreen}
                Dim label As New Windows.Forms.Label() With {.Text = prompt, .Left = 10, .Top = 10, .Width = 290}
                Dim box As New Windows.Forms.TextBox() With {.Text = value, .Left = 10, .Top = 35, .Width = 290, .UseSystemPasswordChar = password}
                Dim ok As New Windows.Forms.Button() With {.Text = "确定", .Left = 140, .Top = 65, .DialogResult = Windows.Forms.DialogResult.OK}
                Dim cancel As New Windows.Forms.Button() With {.Text = "取消", .Left = 225, .Top = 65, .DialogResult = Windows.Forms.DialogResult.Cancel}
                form.Controls.AddRange({label, box, ok, cancel})
                form.AcceptButton = ok
                form.CancelButton = cancel
                Return If(form.ShowDialog() = Windows.Forms.DialogResult.OK, box.Text, Nothing)
            End Using
        End Function
    End Class

End Namespace

''' <summary>Stand-in for the pinyin converter GetPY calls: a character's first kMandarin reading in
''' Unihan_Readings.txt.bz2 of Debian's unicode-data, in lower case with its tone mark dropped and ü kept;
''' "" for a character with no reading, which GetPY then keeps.</summary>
Public NotInheritable Class chs2py
    Private Const ReadingsFile As String = "/usr/share/unicode/Unihan_Readings.txt.bz2"
    Private Shared _readings As Dictionary(Of Char, String)

    Public Shared Function convert(ch As Char) As String
        If _readings Is Nothing Then _readings = ReadReadings()
        Dim reading As String = Nothing
        Return If(_readings.TryGetValue(ch, reading), reading, "")
    End Function

    ''' <summary>Reads every kMandarin line of the file once: "U+5F20&lt;TAB&gt;kMandarin&lt;TAB&gt;zhāng".</summary>
    Private Shared Function ReadReadings() As Dictionary(Of Char, String)
        Dim readings As New Dictionary(Of Char, String)
        Using reader As New IO.StreamReader(New ICSharpCode.SharpZipLib.BZip2.BZip2InputStream(IO.File.OpenRead(ReadingsFile)))
            Dim line = reader.ReadLine()
            Do While line IsNot Nothing
                Dim fields = line.Split(ControlChars.Tab)
                Dim code As Integer
                If fields.Length = 3 AndAlso fields(1) = "kMandarin" AndAlso Integer.TryParse(fields(0).Substring(2), Globalization.NumberStyles.HexNumber, Nothing, code) AndAlso code <= &HFFFF Then
                    ' Decomposed, the tone mark is a combining mark of its own; the diaeresis of ü (U+0308) stays.
                    Dim letters = fields(2).Split(" "c)(0).ToLowerInvariant().Normalize(Text.NormalizationForm.FormD).Where(Function(c) c = ChrW(&H308) OrElse Globalization.CharUnicodeInfo.GetUnicodeCategory(c) <> Globalization.UnicodeCategory.NonSpacingMark)
                    readings(ChrW(code)) = New String(letters.ToArray()).Normalize(Text.NormalizationForm.FormC)
                End If
                line = reader.ReadLine()
            Loop
        End Using
        Return readings
    End Function
End Class
