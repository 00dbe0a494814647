''' <summary>
''' Holds the shared state and helpers for slice labels: the label table's layout, saving it to CSV
''' and loading it back, registry-backed user settings, and a check for a running SmartSDR process.
''' ColumnNames must be filled before any table is built, because both CreateSliceLabelsDataTable
''' and LoadSliceLabelsData look up every column name in it. LoadSliceLabelsData first builds an
''' empty table through CreateSliceLabelsDataTable, then fills it from the CSV file, writing the
''' built-in default labels first if the file does not exist. DataTableToCSV writes a table back in
''' the layout the loader reads. Every setting reads and writes text values under one current-user
''' registry key named from MyTrademark and MyName.
''' </summary>
Module modSDRSliceLabel
    ''' <summary>
    ''' Each member's integer value, 0 to 5 in declaration order, is the key used to look up a
    ''' column name in ColumnNames, and the label table's columns are created in this order.
    ''' </summary>
    Friend Enum ColumnIndices
        LowLimit
        HighLimit
        Mode
        LabelText
        TextColor
        BackgroundColor
    End Enum

    Friend Structure strucSSDRinfo
        Friend ProcessHandle As IntPtr
        Friend WindowHandle As IntPtr
        Friend WindowBounds As RECT
        Friend WindowTitle As String
        Friend IsMinimized As Boolean

        ''' <summary>
        ''' Puts every field back to its empty state: both handles and the bounds to their default
        ''' values, the title to an empty string, and not minimized.
        ''' </summary>
        Friend Sub Initialize()
            Me.ProcessHandle = Nothing
            Me.WindowHandle = Nothing
            Me.WindowBounds = Nothing
            Me.WindowTitle = String.Empty
            Me.IsMinimized = False
        End Sub
    End Structure

    Friend Structure strucSliceLabel
        Dim Text As String
        Dim BackColor As Color
        Dim ForeColor As Color
        Dim SliceLetter As Char
        Dim CW As Boolean
        Dim RTTY As Boolean
        Dim Digital As Boolean
        Dim SSB As Boolean
        Dim AM As Boolean
        Dim FM As Boolean

        ''' <summary>
        ''' Resets the label to an inactive look (gray background, black text, no mode flags) and
        ''' derives its letter from the slice index.
        ''' </summary>
        Sub Initialize(Index As Integer)
            Me.Text = "Not Active"
            Me.BackColor = Color.Gray
            Me.ForeColor = Color.Black
            ' Character code 65 is 'A', so index 0 gives 'A', index 1 gives 'B', and index 3 gives
            ' 'D'.
            Me.SliceLetter = Chr(Index + 65)
            Me.CW = False
            Me.RTTY = False
            Me.Digital = False
            Me.SSB = False
            Me.AM = False
            Me.FM = False
        End Sub
    End Structure

    ''' <summary>
    ''' Fallback values for the registry-backed settings below, used when a value has never been
    ''' stored.
    ''' </summary>
    Friend Const DEFAULT_AlwaysOnTop As Boolean = False
    Friend Const DEFAULT_AnchorToSmartSDR As Boolean = False
    Friend Const DEFAULT_AnchorReference As String = "TL"
    Friend Const DEFAULT_AutoCenter As Boolean = True
    Friend Const DEFAULT_AutoConnect As Boolean = False
    Friend Const DEFAULT_CenterFilter As Boolean = False

    ''' <summary>
    ''' Each of these is created once by its initializer and used as the position when nothing has
    ''' been saved.
    ''' </summary>
    Friend ReadOnly Property DEFAULT_AnchorPosition As New Point(0, 0)
    Friend ReadOnly Property DEFAULT_DisplayPosition As New Point(0, 0)
    Friend ReadOnly Property DEFAULT_EditPosition As New Point(0, 0)

    Friend SSDRinfo As New strucSSDRinfo

    Friend WithEvents SSDR As SSDRlib

    Friend SSDRversion As Integer

    Friend SliceLabelData As DataTable

    Friend SliceLabelsFileName As String

    Friend ColumnNames As Dictionary(Of Integer, String)

    Friend ModeGroups As New SortedList(Of String, String)

    ''' <summary>
    ''' Every get and set reopens the key: getters open it read-only and return the default when it
    ''' does not exist, and setters create it if needed. Booleans are stored as the text "True" or
    ''' "False" and parsed back with CBool.
    ''' </summary>
    Friend Property AlwaysOnTop As Boolean
        Get
            Using regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\" & MyTrademark & "\" & MyName, False)
                If IsNothing(regKey) Then
                    Return False
                Else
                    ' When the key exists but this value does not, the default's text "False" is
                    ' parsed instead; stored text that is not a boolean makes CBool throw.
                    Return CBool(regKey.GetValue("AlwaysOnTop", DEFAULT_AlwaysOnTop.ToString))
                End If
            End Using
        End Get
        Set(value As Boolean)
            Using regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\" & MyTrademark & "\" & MyName)
                regKey.SetValue("AlwaysOnTop", value.ToString, Microsoft.Win32.RegistryValueKind.String)
            End Using
        End Set
    End Property

    Friend Property AnchorPosition As Point
        Get
            Using regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\" & MyTrademark & "\" & MyName, False)
                If IsNothing(regKey) Then
                    Return DEFAULT_AnchorPosition
                Else
                    ' Point.ToString stores text such as {X=10,Y=20}, and the getter hands that
                    ' stored text, or the default's text, to StringToPoint.
                    Return StringToPoint(CStr(regKey.GetValue("AnchorPosition", DEFAULT_AnchorPosition.ToString)))
                End If
            End Using
        End Get
        Set(value As Point)
            Using regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\" & MyTrademark & "\" & MyName)
                regKey.SetValue("AnchorPosition", value.ToString, Microsoft.Win32.RegistryValueKind.String)
            End Using
        End Set
    End Property

    Friend Property AnchorReference As String
        Get
            Using regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\" & MyTrademark & "\" & MyName, False)
                If IsNothing(regKey) Then
                    Return DEFAULT_AnchorReference
                Else
                    ' Stored and returned as plain text with no conversion, defaulting to "TL".
                    Return CStr(regKey.GetValue("AnchorReference", DEFAULT_AnchorReference))
                End If
            End Using
        End Get
        Set(value As String)
            Using regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\" & MyTrademark & "\" & MyName)
                regKey.SetValue("AnchorReference", value, Microsoft.Win32.RegistryValueKind.String)
            End Using
        End Set
    End Property

    Friend Property AnchorToSmartSDR As Boolean
        Get
            Using regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\" & MyTrademark & "\" & MyName, False)
                If IsNothing(regKey) Then
                    Return False
                Else
                    Return CBool(regKey.GetValue("AnchorToSmartSDR", DEFAULT_AnchorToSmartSDR.ToString))
                End If
            End Using
        End Get
        Set(value As Boolean)
            Using regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\" & MyTrademark & "\" & MyName)
                regKey.SetValue("AnchorToSmartSDR", value.ToString, Microsoft.Win32.RegistryValueKind.String)
            End Using
        End Set
    End Property

    Friend Property AutoConnect As Boolean
        Get
            Using regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\" & MyTrademark & "\" & MyName, False)
                If IsNothing(regKey) Then
                    Return False
                Else
                    Return CBool(regKey.GetValue("AutoConnect", DEFAULT_AutoConnect.ToString))
                End If
            End Using
        End Get
        Set(value As Boolean)
            Using regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\" & MyTrademark & "\" & MyName)
                regKey.SetValue("AutoConnect", value.ToString, Microsoft.Win32.RegistryValueKind.String)
            End Using
        End Set
    End Property

    Friend Property DisplayPosition As Point
        Get
            Using regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\" & MyTrademark & "\" & MyName, False)
                If IsNothing(regKey) Then
                    Return DEFAULT_DisplayPosition
                Else
                    Return StringToPoint(CStr(regKey.GetValue("DisplayPosition", DEFAULT_DisplayPosition.ToString)))
                End If
            End Using
        End Get
        Set(value As Point)
            Using regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\" & MyTrademark & "\" & MyName)
                regKey.SetValue("DisplayPosition", value.ToString, Microsoft.Win32.RegistryValueKind.String)
            End Using
        End Set
    End Property

    Friend Property EditPosition As Point
        Get
            Using regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\" & MyTrademark & "\" & MyName, False)
                If IsNothing(regKey) Then
                    Return DEFAULT_EditPosition
                Else
                    Return StringToPoint(CStr(regKey.GetValue("EditPosition", DEFAULT_EditPosition.ToString)))
                End If
            End Using
        End Get
        Set(value As Point)
            Using regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\" & MyTrademark & "\" & MyName)
                regKey.SetValue("EditPosition", value.ToString, Microsoft.Win32.RegistryValueKind.String)
            End Using
        End Set
    End Property

    ''' <summary>
    ''' Builds an empty table with two Double limit columns followed by four String columns, named
    ''' through ColumnNames. It returns Nothing and fills ErrMsg on failure.
    ''' </summary>
    Friend Function CreateSliceLabelsDataTable(Optional ByRef ErrMsg As String = "") As DataTable
        Try
            Dim dc As DataColumn
            Dim dt As New DataTable("SliceLabels")

            ' ColumnNames must already hold an entry for every ColumnIndices value. If it is unset
            ' or a key is missing, the exception is caught below and Nothing is returned.
            dc = New DataColumn(ColumnNames(ColumnIndices.LowLimit), Type.GetType("System.Double"))
            dt.Columns.Add(dc)

            dc = New DataColumn(ColumnNames(ColumnIndices.HighLimit), Type.GetType("System.Double"))
            dt.Columns.Add(dc)

            dc = New DataColumn(ColumnNames(ColumnIndices.Mode), Type.GetType("System.String"))
            dt.Columns.Add(dc)

            dc = New DataColumn(ColumnNames(ColumnIndices.LabelText), Type.GetType("System.String"))
            dt.Columns.Add(dc)

            dc = New DataColumn(ColumnNames(ColumnIndices.TextColor), Type.GetType("System.String"))
            dt.Columns.Add(dc)

            dc = New DataColumn(ColumnNames(ColumnIndices.BackgroundColor), Type.GetType("System.String"))
            dt.Columns.Add(dc)

            ' The table starts with no pending changes, so only later edits show up as changes.
            dt.AcceptChanges()

            Return dt
        Catch ex As Exception
            ErrMsg = "Function:  CreateSetupFile -- " & ex.Message & vbNewLine
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' A value holding a comma or a quote is written in quotes, its quotes doubled, so that it
    ''' loads back as one field.
    ''' </summary>
    Friend Function DataTableToCSV(strFile As String, ByRef dt As DataTable, Optional ByRef ErrMsg As String = "") As Boolean
        Try
            Dim sb As New Text.StringBuilder
            Dim lines As New System.Collections.Generic.List(Of String)
            Dim separator As String = ""

            'Write column headings
            For Each dc As DataColumn In dt.Columns
                ' Headings are written as they are, without the quoting applied to data fields.
                sb.Append(separator).Append(dc.ColumnName)
                separator = ","
            Next
            lines.Add(sb.ToString)

            For Each row As DataRow In dt.Rows
                separator = ""
                sb = New Text.StringBuilder
                For Each dc As DataColumn In dt.Columns
                    ' A null cell (DBNull) turns into an empty string here, so it is saved as a
                    ' blank field.
                    Dim field As String = row(dc.ColumnName).ToString
                    ' For example, the text say "hi" is written as "say ""hi""", and A,B is
                    ' written as "A,B".
                    If field.Contains(",") OrElse field.Contains("""") Then field = """" & field.Replace("""", """""") & """"
                    sb.Append(separator).Append(field)
                    separator = ","
                Next
                lines.Add(sb.ToString)
            Next

            ' Replaces any existing file, writing the header line first and then one line per row.
            IO.File.WriteAllLines(strFile, lines.ToArray)
            Return True
        Catch ex As Exception
            ErrMsg = "Function:  CreateSetupFile -- " & ex.Message & vbNewLine
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Replaces dt with a freshly built table filled from the CSV file. It returns False with the
    ''' exception message in ErrMsg if any step fails.
    ''' </summary>
    Friend Function LoadSliceLabelsData(strFileName As String, ByRef dt As DataTable, Optional ByRef ErrMsg As String = "") As Boolean
        Try
            ' dt is replaced through ByRef before anything is read, so after a later failure the
            ' caller holds the rows added up to that point.
            dt = CreateSliceLabelsDataTable(ErrMsg)
            If IsNothing(dt) Then
                Throw New ApplicationException("Error creating SliceLabels data table:  " & ErrMsg)
            End If

            ' On a first run with no file, the built-in default labels are written out and then
            ' loaded like any saved file.
            If Not IO.File.Exists(strFileName) Then IO.File.WriteAllText(strFileName, My.Resources.DefaultLabels)

            Dim lines As String() = IO.File.ReadAllLines(strFileName)
            ' The header is split on commas with no quote handling. An empty file makes lines(0)
            ' throw, so the load returns False.
            Dim hdrs As String() = Split(lines(0), ",")
            ' Every table column must be named in the header. Header order may differ from the
            ' table's, and extra headings are allowed.
            For Each dc As DataColumn In dt.Columns
                If Not hdrs.Contains(dc.ColumnName) Then
                    Throw New ApplicationException("Invalid CSV file format!")
                End If
            Next
            Dim dr As DataRow
            For i As Integer = 1 To lines.Length - 1
                dr = dt.NewRow
                ' A quoted field may hold commas; its doubled quotes read back as one.
                Dim cols As String() = New FileIO.TextFieldParser(New IO.StringReader(lines(i))) With {.Delimiters = {","}, .TrimWhiteSpace = False}.ReadFields
                ' Every data line must split into exactly as many fields as the header. A blank
                ' line in the middle gives no fields and fails this check.
                If IsNothing(cols) OrElse cols.Length <> hdrs.Length Then
                    Throw New ApplicationException("Invalid CSV file format!")
                End If
                ' Fields are matched to columns by header position, so the file's column order
                ' does not matter. A heading that matches no ColumnNames entry hits no Case, and
                ' its field is dropped.
                For colIndex As Integer = 0 To cols.Length - 1
                    Dim colName As String = hdrs(colIndex)
                    Select Case colName
                        Case ColumnNames(ColumnIndices.LowLimit)
                            ' CDbl throws on text that is not a number, which stops the whole load
                            ' and returns False.
                            dr(ColumnNames(ColumnIndices.LowLimit)) = CDbl(cols(colIndex))
                        Case ColumnNames(ColumnIndices.HighLimit)
                            dr(ColumnNames(ColumnIndices.HighLimit)) = CDbl(cols(colIndex))
                        Case ColumnNames(ColumnIndices.Mode)
                            dr(ColumnNames(ColumnIndices.Mode)) = cols(colIndex)
                        Case ColumnNames(ColumnIndices.LabelText)
                            dr(ColumnNames(ColumnIndices.LabelText)) = cols(colIndex)
                        Case ColumnNames(ColumnIndices.TextColor)
                            dr(ColumnNames(ColumnIndices.TextColor)) = cols(colIndex)
                        Case ColumnNames(ColumnIndices.BackgroundColor)
                            dr(ColumnNames(ColumnIndices.BackgroundColor)) = cols(colIndex)
                    End Select
                Next
                dt.Rows.Add(dr)
            Next

            ' Marks the loaded rows as unchanged, so they do not count as new edits.
            dt.AcceptChanges()
            Return True
        Catch ex As Exception
            ErrMsg = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reports whether at least one process named SmartSDR exists.
    ''' </summary>
    Friend Function SmartSDRisRunning() As Boolean
        Try
            Dim pArray As Process() = Process.GetProcessesByName("SmartSDR")
            ' With no such process the array is empty, so pArray(0) throws; the error is caught
            ' and the function returns False. When a process exists, the first element is not
            ' Nothing and the function returns True.
            Return Not IsNothing(pArray(0))
        Catch ex As Exception
            Return False
        End Try
    End Function

End Module
