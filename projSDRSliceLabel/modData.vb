' Helpers for DataSet work: building typed columns, reading and upserting one value in a table
' keyed by an index column, turning DBNull into defaults, and loading or saving a DataSet as XML.
' Most routines report failure by returning False and filling a ByRef ErrMsg instead of throwing,
' so callers must test the result. GetDataSetValue and SetDataSetValue build the same quoted
' Select filter, so a value written by one is found by the other.
Imports System.IO

Module modData

	'* *********************************************************
	'*	AddDataColumn() routines:
	'*		Adds a typed column to a data table with additional
	'*		parameters that determine whether or not the column
	'*		value can be null or if the value must be unique
	'* *********************************************************
	Friend Function AddDataColumn(ByRef dt As DataTable, ByVal Name As String, ByVal Caption As String, ByVal AllowNull As Boolean, ByVal IsUnique As Boolean, ByVal DefaultValue As Object, Optional ByRef ErrMsg As String = "") As Boolean
		' DataType comes from the runtime type of DefaultValue, so a Nothing default throws here
		' and the function returns False with the message. Unlike the typed overloads below, this
		' overload does not pass failures to LogException.
		Dim dc As New DataColumn()
		Try
			dc.DataType = DefaultValue.GetType
			dc.ColumnName = Name
			dc.Caption = Caption
			dc.AllowDBNull = AllowNull
			dc.Unique = IsUnique
			' Example: "<auto|100>" loses "<auto|" and leaves "100>". The ">|" replace finds
			' nothing, and Val reads the digits up to the ">" to give seed 100. A seed with no
			' leading digits gives 0.
			If DefaultValue Like "<auto|*>" Then
				'DefaultValue is SPECIALLY ENCODED string of format "<auto|xxx..." where xxx is any seed value
				dc.AutoIncrement = True
				Dim strSeed As String = CStr(DefaultValue)
				strSeed = Replace(strSeed, "<auto|", "")
				strSeed = Replace(strSeed, ">|", "")
				dc.AutoIncrementSeed = CLng(Val(strSeed))
			Else
				dc.DefaultValue = DefaultValue
			End If
			' A duplicate or otherwise invalid column name makes Add throw, which lands in the
			' Catch and returns False.
			dt.Columns.Add(dc)
			AddDataColumn = True
		Catch ex As Exception
			ErrMsg = ex.Message
			AddDataColumn = False
		End Try
		dc = Nothing
	End Function
	''' <summary>
	''' The typed overloads set DataType themselves and use Name as the caption, so the literal's
	''' type picks the overload: 0 gives Int32, 0.0 Double, 0.0F Single, "" String and False
	''' Boolean.
	''' </summary>
	Friend Function AddDataColumn(ByRef dt As DataTable, ByVal Name As String, ByVal AllowNull As Boolean, ByVal IsUnique As Boolean, ByVal DefaultValue As Integer, Optional ByRef ErrMsg As String = "") As Boolean
		Dim dc As New DataColumn
		Try
			dc.DataType = System.Type.GetType("System.Int32")
			dc.AllowDBNull = AllowNull
			dc.Unique = IsUnique
			dc.Caption = Name
			dc.ColumnName = Name
			dc.DefaultValue = DefaultValue
			dt.Columns.Add(dc)
			AddDataColumn = True
		Catch ex As Exception
			LogException(ex, False)
			ErrMsg = ex.Message
			AddDataColumn = False
		End Try
		dc = Nothing
	End Function
	Friend Function AddDataColumn(ByRef dt As DataTable, ByVal Name As String, ByVal AllowNull As Boolean, ByVal IsUnique As Boolean, ByVal DefaultValue As String, Optional ByRef ErrMsg As String = "") As Boolean
		Dim dc As New DataColumn
		Try
			dc.DataType = System.Type.GetType("System.String")
			dc.AllowDBNull = AllowNull
			dc.Unique = IsUnique
			dc.Caption = Name
			dc.ColumnName = Name
			dc.DefaultValue = DefaultValue
			dt.Columns.Add(dc)
			AddDataColumn = True
		Catch ex As Exception
			LogException(ex, False)
			ErrMsg = ex.Message
			AddDataColumn = False
		End Try
		dc = Nothing
	End Function
	Friend Function AddDataColumn(ByRef dt As DataTable, ByVal Name As String, ByVal AllowNull As Boolean, ByVal IsUnique As Boolean, ByVal DefaultValue As Date, Optional ByRef ErrMsg As String = "") As Boolean
		Dim dc As New DataColumn
		Try
			dc.DataType = System.Type.GetType("System.DateTime")
			dc.AllowDBNull = AllowNull
			dc.Unique = IsUnique
			dc.Caption = Name
			dc.ColumnName = Name
			dc.DefaultValue = DefaultValue
			dt.Columns.Add(dc)
			AddDataColumn = True
		Catch ex As Exception
			LogException(ex, False)
			ErrMsg = ex.Message
			AddDataColumn = False
		End Try
		dc = Nothing
	End Function
	Friend Function AddDataColumn(ByRef dt As DataTable, ByVal Name As String, ByVal AllowNull As Boolean, ByVal IsUnique As Boolean, ByVal DefaultValue As TimeSpan, Optional ByRef ErrMsg As String = "") As Boolean
		Dim dc As New DataColumn
		Try
			dc.DataType = System.Type.GetType("System.TimeSpan")
			dc.AllowDBNull = AllowNull
			dc.Unique = IsUnique
			dc.Caption = Name
			dc.ColumnName = Name
			dc.DefaultValue = DefaultValue
			dt.Columns.Add(dc)
			AddDataColumn = True
		Catch ex As Exception
			LogException(ex, False)
			ErrMsg = ex.Message
			AddDataColumn = False
		End Try
		dc = Nothing
	End Function
	Friend Function AddDataColumn(ByRef dt As DataTable, ByVal Name As String, ByVal AllowNull As Boolean, ByVal IsUnique As Boolean, ByVal DefaultValue As Single, Optional ByRef ErrMsg As String = "") As Boolean
		Dim dc As New DataColumn
		Try
			dc.DataType = System.Type.GetType("System.Single")
			dc.AllowDBNull = AllowNull
			dc.Unique = IsUnique
			dc.Caption = Name
			dc.ColumnName = Name
			dc.DefaultValue = DefaultValue
			dt.Columns.Add(dc)
			AddDataColumn = True
		Catch ex As Exception
			LogException(ex, False)
			ErrMsg = ex.Message
			AddDataColumn = False
		End Try
		dc = Nothing
	End Function
	Friend Function AddDataColumn(ByRef dt As DataTable, ByVal Name As String, ByVal AllowNull As Boolean, ByVal IsUnique As Boolean, ByVal DefaultValue As Double, Optional ByRef ErrMsg As String = "") As Boolean
		Dim dc As New DataColumn
		Try
			dc.DataType = System.Type.GetType("System.Double")
			dc.AllowDBNull = AllowNull
			dc.Unique = IsUnique
			dc.Caption = Name
			dc.ColumnName = Name
			dc.DefaultValue = DefaultValue
			dt.Columns.Add(dc)
			AddDataColumn = True
		Catch ex As Exception
			LogException(ex, False)
			ErrMsg = ex.Message
			AddDataColumn = False
		End Try
		dc = Nothing
	End Function
	Friend Function AddDataColumn(ByRef dt As DataTable, ByVal Name As String, ByVal AllowNull As Boolean, ByVal IsUnique As Boolean, ByVal DefaultValue As Boolean, Optional ByRef ErrMsg As String = "") As Boolean
		Dim dc As New DataColumn
		Try
			dc.DataType = System.Type.GetType("System.Boolean")
			dc.AllowDBNull = AllowNull
			dc.Unique = IsUnique
			dc.Caption = Name
			dc.ColumnName = Name
			dc.DefaultValue = DefaultValue
			dt.Columns.Add(dc)
			AddDataColumn = True
		Catch ex As Exception
			LogException(ex, False)
			ErrMsg = ex.Message
			AddDataColumn = False
		End Try
		dc = Nothing
	End Function

	''' <summary>
	''' Returns the value column of the first row whose index column equals strIndexValue, as text.
	''' strDefault chooses the mode. Left as Nothing, a missing row, a null value or any exception
	''' returns False with ErrMsg. Given any string, even "", each of those cases returns True with
	''' strValue set to it.
	''' </summary>
	Friend Function GetDataSetValue(ByRef ds As DataSet, ByVal strTable As String, ByVal strIndexColumn As String, ByVal strIndexValue As String, ByVal strValueColumn As String, ByRef strValue As String, Optional ByVal strDefault As String = Nothing, Optional ByRef ErrMsg As String = "") As Boolean
		Try
			' Single quotes in the key are doubled so the filter stays valid, e.g. key it's
			' becomes IndexCol = 'it''s'. The column name goes in as is, so a name Select cannot
			' parse throws and takes the Catch path.
			Dim rows() As DataRow = ds.Tables(strTable).Select(strIndexColumn & " = '" & Replace(strIndexValue, "'", "''") & "'")
			If rows.Length = 0 Then
				If IsNothing(strDefault) Then
					ErrMsg = "Record not found!"
					Return False
				Else
					strValue = strDefault
					Return True
				End If
			Else
				' Only the first match is read; later rows with the same key are ignored.
				If IsDBNull(rows(0)(strValueColumn)) Then
					If IsNothing(strDefault) Then
						ErrMsg = "Value is null!"
						Return False
					Else
						strValue = strDefault
						Return True
					End If
				Else
					strValue = CStr(rows(0)(strValueColumn))
					Return True
				End If
			End If
		Catch ex As Exception
			If IsNothing(strDefault) Then
				ErrMsg = "Error getting value:  " & ex.Message
				Return False
			Else
				strValue = strDefault
				Return True
			End If
		End Try
	End Function

	''' <summary>
	''' A Nothing argument is not DBNull, so it skips the default and CDate turns it into Date's
	''' default value.
	''' </summary>
	Friend Function GetDBdate(ByVal dbDate As Object, Optional ByVal DefaultDate As Date = #1/1/1900#) As Date
		If IsDBNull(dbDate) Then dbDate = DefaultDate
		Return CDate(dbDate)
	End Function
	''' <summary>
	''' Returns Object, so a non-null value comes back with its stored type unchanged; only the null
	''' case yields a Double.
	''' </summary>
	Friend Function GetDBdouble(ByVal dbDouble As Object, Optional ByVal DefaultDouble As Double = 0) As Object
		If IsDBNull(dbDouble) Then
			Return DefaultDouble
		Else
			Return dbDouble
		End If
	End Function
	Friend Function GetDBstring(ByVal dbString As Object, Optional ByVal DefaultString As String = "") As String
		If IsDBNull(dbString) Then dbString = DefaultString
		Return CStr(dbString)
	End Function

	''' <summary>
	''' Replaces ds with a new DataSet, so nothing from the caller's old one survives. TableNames is
	''' resized to one entry per table read, and a file with no tables gives an empty array.
	''' </summary>
	Friend Function LoadXMLdata(ByVal FileName As String, ByRef ds As DataSet, Optional ByRef TableNames() As String = Nothing, Optional ByRef ErrMsg As String = "") As Boolean
		Try
			If Not IO.File.Exists(FileName) Then
				Throw New ApplicationException("XML data file """ & FileName & """ not found!")
			Else
				ds = New DataSet
				ds.ReadXml(FileName)
				ReDim TableNames(0 To ds.Tables.Count - 1)
				For i As Integer = 0 To ds.Tables.Count - 1
					TableNames(i) = ds.Tables(i).TableName
				Next
				Return True
			End If
		Catch ex As Exception
			ErrMsg = ex.Message
			Return False
		End Try
	End Function
	''' <summary>
	''' Same as LoadXMLdata but reads XML text held in memory; text ReadXml cannot parse returns
	''' False.
	''' </summary>
	Friend Function LoadXMLstring(ByVal strData As String, ByRef ds As DataSet, Optional ByRef TableNames() As String = Nothing, Optional ByRef ErrMsg As String = "") As Boolean
		Try
			Dim sr As New IO.StringReader(strData)
			ds = New DataSet
			ds.ReadXml(sr)
			ReDim TableNames(0 To ds.Tables.Count - 1)
			For i As Integer = 0 To ds.Tables.Count - 1
				TableNames(i) = ds.Tables(i).TableName
			Next
			Return True
		Catch ex As Exception
			ErrMsg = ex.Message
			Return False
		End Try
	End Function

	''' <summary>
	''' Anything other than these four types counts as numeric, so TimeSpan, Decimal, Object and
	''' Guid all return True.
	''' </summary>
	Friend Function IsNumericType(ByVal t As Type) As Boolean
		If t Is GetType(System.Boolean) Then
			Return False
		ElseIf t Is GetType(System.Char) Then
			Return False
		ElseIf t Is GetType(System.DateTime) Then
			Return False
		ElseIf t Is GetType(System.String) Then
			Return False
		Else
			Return True
		End If
	End Function
	''' <summary>
	''' The type-based defaults follow the same four exceptions as IsNumericType, and a Nothing
	''' DefaultValue means the type default is used. Example: NoNull(DBNull.Value, GetType(Double))
	''' returns a boxed Integer 0, not 0.0.
	''' </summary>
	Friend Function NoNull(ByVal dbValue As Object, ByVal t As Type, Optional ByVal DefaultValue As Object = Nothing) As Object
		If IsNothing(DefaultValue) Then
			If t Is GetType(System.Boolean) Then
				DefaultValue = False
			ElseIf t Is GetType(System.Char) Then
				DefaultValue = Chr(0)
			ElseIf t Is GetType(System.DateTime) Then
				DefaultValue = #12:00:00 AM#
			ElseIf t Is GetType(System.String) Then
				DefaultValue = ""
			Else
				DefaultValue = 0
			End If
		End If
		If IsDBNull(dbValue) Or IsNothing(dbValue) Then
			Return DefaultValue
		Else
			Return dbValue
		End If
	End Function

	''' <summary>
	''' Writes the schema inline so ReadXml in LoadXMLdata can restore column types, then stamps the
	''' file with the current time.
	''' </summary>
	Friend Function SaveXMLdata(ByVal FileName As String, ByRef ds As DataSet, Optional ByRef ErrMsg As String = "") As Boolean
		Try
			If IO.File.Exists(FileName) Then IO.File.Delete(FileName)
			ds.WriteXml(FileName, XmlWriteMode.WriteSchema)
			IO.File.SetLastWriteTime(FileName, Now)
			Return True
		Catch ex As Exception
			ErrMsg = "Error saving data to XML file """ & FileName & """:  " & vbCrLf & ex.Message
			Return False
		End Try
	End Function

	''' <summary>
	''' Upserts one value. With no matching row, a new row gets only the index and value columns, so
	''' any other column needs a default or must allow null, or Rows.Add throws and the call returns
	''' False.
	''' </summary>
	Friend Function SetDataSetValue(ByRef ds As DataSet, ByVal strTable As String, ByVal strIndexColumn As String, ByVal strIndexValue As String, ByVal strValueColumn As String, ByVal strValue As String, Optional ByRef ErrMsg As String = "") As Boolean
		Try
			Dim rows() As DataRow = ds.Tables(strTable).Select(strIndexColumn & " = '" & Replace(strIndexValue, "'", "''") & "'")
			If rows.Length = 0 Then
				'add value
				Dim newrow As DataRow = ds.Tables(strTable).NewRow
				newrow(strIndexColumn) = strIndexValue
				newrow(strValueColumn) = strValue
				ds.Tables(strTable).Rows.Add(newrow)
			Else
				'update value
				rows(0)(strValueColumn) = strValue
			End If
			' AcceptChanges commits every pending change in the whole DataSet, not just this row,
			' so afterwards all rows read as Unchanged and GetChanges finds nothing.
			ds.AcceptChanges()
			Return True
		Catch ex As Exception
			ErrMsg = "Error setting value:  " & ex.Message
			Return False
		End Try
	End Function

End Module
