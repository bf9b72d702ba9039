' Reads and writes rows of the TabVar code/field/value table, updates single Computer columns,
' lists Process and Software rows, and builds INSERT text for software inventory. Queries are
' built as strings with Escape applied to values and run through Query, which returns an Integer,
' or QueryReaderStart, which returns a reader; GetProcess also passes a parameter dictionary. The
' AddSoftware and AddSoftware_PC overloads write nothing themselves. They look up ids through
' AlreadyExist and return INSERT statements for the caller to add to its query_result text, and
' several of them skip a statement that text already contains. Is_MSSQL chooses between SQL Server
' and SQLite syntax, such as TOP versus LIMIT.
Imports System.Data.Common
Imports System.Threading
Imports CommonLibrary.ITAssetTool.DataType

Partial Public Class Database


	''' <summary>
	'''     Get TabVar Data
	''' </summary>
	''' <param name="Code">TabVarCode</param>
	''' <param name="value">TabVarValue</param>
	''' <returns>Elenco delle TabVar</returns>
	Public Function GetTabVar(Code As String,
							  Optional Field As String = Nothing,
							  Optional value As String = Nothing,
							  Optional id As String = Nothing,
							  Optional order As String = "") As List(Of TabVar)
		' Code is always filtered, and each later filter is added only when its argument has
		' non-blank text; for example GetTabVar("X", "F") yields "Select * From TabVar Where
		' Code='X' AND Field='F'".
		Dim Query As String = "Select * From TabVar Where Code='" & Escape(Code) & "'"

		' For VB strings, comparing with Nothing is the same as comparing with "", so both Nothing
		' and an empty Field skip this filter.
		If Field <> Nothing AndAlso Field.Trim.Length > 0 Then Query &= " AND Field='" & Escape(Field) & "'"

		' se il valore passato non è nulo..
		If value <> Nothing Then

			' se il valore passato NON contiene il carattere di LIKE
			If value.Trim.Length > 0 AndAlso Not value.Contains("%") Then
				' A value without % is an exact match, and one containing % becomes a LIKE
				' pattern, so "abc%" matches every Value starting with abc; a blank value adds no
				' filter.
				Query &= " AND Value='" & Escape(value) & "'"
			End If

			' se il valore passato coontiene caratteri di LIKE
			If value.Trim.Length > 0 AndAlso value.Contains("%") Then
				Query &= " AND Value LIKE '" & Escape(value) & "'"
			End If
		End If

		' Id is compared as quoted text, so a numeric id such as "12" is sent as '12'.
		If id <> Nothing AndAlso id.Trim.Length > 0 Then
			Query &= " AND Id='" & Escape(id) & "'"
		End If

		' The order text is placed after ORDER BY as given, so it must be a valid column list such
		' as "Field ASC".
		If Not order = String.Empty Then Query &= " ORDER BY " & order

		' Creo la lista di ritorno
		Dim list = New List(Of TabVar)

		' Closing before Open resets a connection left in a non-open state; if it still reports
		' Connecting, the method waits 5 seconds before reading.
		Dim Connection = GetConnessione()
		If Not Connection.State = ConnectionState.Open Then

			Connection.Close()
			Connection.Open()
		End If
		If Connection.State = ConnectionState.Connecting Then Thread.Sleep(5000)
		Using reader = QueryReaderStart(Query, Nothing)

			' When the first QueryReaderStart returns Nothing, the query is started once more; if
			' that also fails, the error is caught and logged and an empty list is returned.
			If reader Is Nothing Then
				' esegue la query
				Using localReader = QueryReaderStart(Query, Nothing)
					Try
						While localReader.Read()
							' Each row becomes a TabVar built from the Id, Code, Field and Value
							' columns, in that order.
							Dim s = New TabVar(localReader.Item("Id"), localReader.Item("Code"),
									localReader.Item("Field"), localReader.Item("Value"))
							list.Add(s)
						End While

					Catch ex As Exception
						' Read errors are logged together with the full query text, and any rows
						' read before the failure are still returned.
						Console.WriteLine(Now & " GetTabVar")
						Logger.Log(Logger.ErrorLevel.LOG_ERR, "QyeryError: " & Query & " >>> " & ex.Message, 0)
					End Try
				End Using

				Return list
			End If

			' eseguo la query
			Try
				' Normal path: every row of the first reader becomes a TabVar, in the order the
				' database returns them.
				While reader.Read()
					Dim s = New TabVar(reader.Item("Id"), reader.Item("Code"),
							reader.Item("Field"), reader.Item("Value"))
					list.Add(s)
				End While
			Catch ex As Exception
				Console.WriteLine(Now & " GetTabVar")
				Logger.Log(Logger.ErrorLevel.LOG_ERR, "QyeryError: " & Query & " >>> " & ex.Message, 0)
			End Try
		End Using


		Return list
	End Function


	''' <summary>
	''' Warranty and id are placed without quotes, so after Escape they must be literals the
	''' database accepts, such as numbers; the result is whatever Query returns.
	''' </summary>
	Public Function UpdateComputerWarranty(id As String, Warranty As String) As Integer
		Return Query($"UPDATE Computer SET Warranty={Escape(Warranty)} WHERE Id={Escape(id)}")
	End Function

	''' <summary>
	''' Same pattern as UpdateComputerWarranty, for the Notebook column.
	''' </summary>
	Public Function UpdateComputerNotebook(id As String, Notebook As String) As Integer
		Return Query($"UPDATE Computer SET Notebook={Escape(Notebook)} WHERE Id={Escape(id)}")
	End Function

	''' <summary>
	''' Renames SoftwarePc and Computer to SoftwarePcSec and ComputerSec, then creates a new, empty
	''' SoftwarePc; Computer is not recreated here. The two branches differ only in INT versus
	''' INTEGER for the key. An exception stops at the failing step without undoing earlier renames,
	''' and the return value is always 0.
	''' </summary>
	Public Function BKTableSecurity() As Integer
		Dim Result As Integer
		Dim strQuery As String = String.Empty
		Try
			strQuery = "ALTER TABLE SoftwarePc RENAME TO SoftwarePcSec;"
			Query(strQuery)
			strQuery = "ALTER TABLE Computer RENAME TO ComputerSec;"
			Query(strQuery)
			If Is_MSSQL Then
				Query("CREATE TABLE SoftwarePc (Id INT PRIMARY KEY, Id_Software INTEGER, Id_Computer INTEGER, Date TEXT, Advance TEXT)")
			Else
				Query("CREATE TABLE SoftwarePc (Id INTEGER PRIMARY KEY, Id_Software INTEGER, Id_Computer INTEGER, Date TEXT, Advance TEXT)")
			End If

		Catch ex As Exception
		End Try
		Return Result
	End Function


	''' <summary>
	'''     Update TabVar Value
	''' </summary>
	''' <param name="Code"> TabVarcode</param>
	''' <param name="Field"> TabVarField </param>
	''' <param name="value"> TabVarValue</param>
	Public Function UpdateTabVar(Code As String, Field As String, value As String, Optional id As String = "") _
		As Integer
		' create the query


		Dim query_id As String = String.Empty
		' A non-empty id narrows the update to one row; with the default "", every row matching
		' both Code and Field gets the new Value.
		If id <> String.Empty Then query_id = " AND Id='" & Escape(id) & "'"
		Dim strQuery As String = "UPDATE Tabvar SET Value='" & Escape(value) & "'" & " WHERE Code='" & Escape(Code) & "'" & _
						   " AND Field='" & Escape(Field) & "'" & query_id

		Return Query(strQuery)
	End Function

	''' <summary>
	''' Sets the same Value on every row that has this Code, whatever its Field.
	''' </summary>
	Public Function UpdateValueTabVar(Code As String, value As String) As Integer
		' create the query

		Dim strQuery As String = "UPDATE Tabvar SET Value='" & Escape(value) & "' WHERE Code='" & Escape(Code) & "'"
		Return Query(strQuery)

	End Function

	''' <summary>
	''' The reverse of UpdateTabVar: rows are found by Code and Value, and their Field is replaced.
	''' </summary>
	Public Function UpdateFieldTabVar(Code As String, Field As String, value As String) As Integer
		' create the query

		Dim strQuery As String = "UPDATE Tabvar SET Field='" & Escape(Field) & "' WHERE Code='" & Escape(Code) & "' AND Value='" & Escape(
			value) & "'"
		Return Query(strQuery)

	End Function

	''' <summary>
	''' Restituisce l'elenco dei processi
	''' </summary>
	''' <returns>Array di IATProcess</returns>
	Public Function GetProcess(Optional ByVal where As Object = Nothing, Optional limit As Object = 0) As IATProcess()
		Dim list As ArrayList
		Dim strWhere As String = ""
		Dim Query As String = ""

		' where is late-bound and must be a Dictionary(Of String, Object); each key becomes a
		' named parameter, so {"Id_Computer": 5} gives "Id_Computer = @Id_Computer", and the same
		' dictionary supplies the values.
		If where IsNot Nothing AndAlso where.Keys.Count > 0 Then
			strWhere = String.Join(" AND ", CType(where, Dictionary(Of String, Object)).Keys.Select(Function(k) k & " = @" & k))
		End If


		list = New ArrayList()

		If Not Is_MSSQL Then Query = "SELECT * FROM Process"
		' On SQL Server a positive limit becomes TOP(n) and the NOLOCK hint is added; on SQLite
		' the limit is appended as LIMIT n after the WHERE clause.
		If Is_MSSQL Then Query = "SELECT " & If(limit > 0, "TOP(" & limit & ") ", "") & "* FROM [Process] (NOLOCK)"
		If where IsNot Nothing AndAlso where.Keys.Count > 0 Then Query &= " WHERE " & strWhere
		If limit > 0 And Not Is_MSSQL Then Query &= " LIMIT " & limit

		' create the query
		Using Reader = QueryReaderStart(Query, where)
			Try
				While Reader.Read()
					Dim s = New IATProcess(
						Reader.Item("Id_Computer"),
						Reader.Item("Name"),
						Reader.Item("Memory"),
						Reader.Item("DatePc"))

					list.Add(s)
				End While
			Catch ex As Exception
				' A read error shows a message box and is logged with the query, and the processes
				' read so far are still returned.
				MsgBox("Errore nella chiusura database")
				Logger.Log(Logger.ErrorLevel.LOG_ERR, "QyeryError: " & Query & " >>> " & ex.Message, 0)
			End Try
		End Using

		Return list.ToArray(GetType(IATProcess))
	End Function

	Public Function AddSoftware(Id_Computer As Long, software As Software, DatePC As Integer,
								query_result As String) As String
		' Unpacks the Software object; its RegID is passed in the position of the private
		' overload's InstallLocation parameter.
		Return AddSoftware(Id_Computer, software.NomeSoftware, software.VersioneSoftware,
					  software.Vendor, software.RegID, DatePC, query_result)
	End Function

	Private Function AddSoftware(Id_Computer, NameSoftware, VersionSoftware, Vendor, InstallLocation, DatePC,
								Query_result) As String
		Dim table As TableList = TableList.Software
		Dim result As String = String.Empty
		Dim ColumnFilter As String = PrimaryCow.Software
		Dim where As New Dictionary(Of String, Object) From {
			{RowsNameTable.Software.NomeSoftware, NameSoftware},
			{RowsNameTable.Software.VersioneSoftware, VersionSoftware},
			{RowsNameTable.Software.Vendor, Vendor}
		}

		' ColumnFilter is given to AlreadyExist as its WHERE text and the dictionary as its
		' parameter values; a converted result of 0 or less means no matching Software row, so an
		' INSERT with Hide 1 and DatePC is produced.
		If CInt(AlreadyExist(table, ColumnFilter, where, Nothing)) <= 0 Then
			If Not Is_MSSQL Then
				result = result & "INSERT INTO Software (Name, Version, Vendor, Hide, Date) VALUES ('" & Escape(NameSoftware) & "', '" & Escape(VersionSoftware) & "', '" & Escape(Vendor) & "', " & 1 & ", " & DatePC & ");"
			Else
				Dim PC_software As String = "INSERT INTO Software (Name, Version, Vendor, Hide, Date) VALUES ('" & Escape(NameSoftware) & "', '" & Escape(VersionSoftware) & "', '" & Escape(Vendor) & "', " & 1 & ", " & DatePC & ");"
				' On SQL Server the statement is skipped if Query_result already contains exactly
				' the same text, which keeps one batch from inserting the same software twice; the
				' SQLite branch appends it either way.
				If Not Query_result.ToString.Contains(PC_software) Then result &= PC_software
			End If
		End If

		Logger.Log(Logger.ErrorLevel.LOG_DEBUG, "Add software for Computer n." & Id_Computer & ": " & NameSoftware & ";", 0)
		' Returns only the statement built here, or an empty string; the caller is expected to
		' append it to its batch.
		Return result
	End Function

	Public Function AddSoftware_PC(Id_Computer As Long, software As Software, DatePC As Integer,
							Query_result As String, SoftwareAdvance As Boolean) As String
		Return AddSoftware_PC(Id_Computer, software.NomeSoftware, software.VersioneSoftware,
					  software.Vendor, software.RegID, DatePC, Query_result, SoftwareAdvance)
	End Function


	Private Function AddSoftware_PC(Id_Computer, NameSoftware, VersionSoftware, Vendor, RegID, DatePC, Query_result,
								  Advance) As String
		Dim table As TableList = TableList.Software
		Dim result As String = String.Empty
		Dim ColumnFilter As String
		Dim where As New Dictionary(Of String, Object)
		Dim Id_Software As Integer
		' Both branches build the same name, version and vendor filter on Software.
		If Advance Then
			ColumnFilter = PrimaryCow.Software
			where.Add(RowsNameTable.Software.NomeSoftware, NameSoftware)
			where.Add(RowsNameTable.Software.VersioneSoftware, VersionSoftware)
			where.Add(RowsNameTable.Software.Vendor, Vendor)
		Else
			ColumnFilter = PrimaryCow.Software
			where.Add(RowsNameTable.Software.NomeSoftware, NameSoftware)
			where.Add(RowsNameTable.Software.VersioneSoftware, VersionSoftware)
			where.Add(RowsNameTable.Software.Vendor, Vendor)
		End If

		' Verifissime che esista porca miseria
		Id_Software = CInt(AlreadyExist(table, ColumnFilter, where, Nothing))


		' The same dictionary is reused for SoftwarePc, with the software id, computer id and date
		' as parameter values.
		table = TableList.SoftwarePc
		where.Clear()
		where.Add(RowsNameTable.SoftwarePc.Id_Software, Id_Software)
		where.Add(RowsNameTable.SoftwarePc.Id_Computer, Id_Computer)
		where.Add(RowsNameTable.SoftwarePc.Date, DatePC)

		If Advance = True Then
			ColumnFilter = PrimaryCow.SoftwarePc

			' Id_Software is overwritten with the SoftwarePc lookup, and only a result of 0 leads
			' to an insert.
			Id_Software = CInt(AlreadyExist(table, ColumnFilter, where, Nothing))

			If Id_Software = 0 Then
				table = TableList.Software
				where.Clear()
				ColumnFilter = PrimaryCow.Software
				where.Add(RowsNameTable.Software.NomeSoftware, NameSoftware)
				where.Add(RowsNameTable.Software.VersioneSoftware, VersionSoftware)
				where.Add(RowsNameTable.Software.Vendor, Vendor)

				' Looks up the Software id again, because the previous call replaced it with the
				' SoftwarePc result.
				Id_Software = CInt(AlreadyExist(table, ColumnFilter, where, Nothing))
				' The RegID text goes into the Advance column of the new SoftwarePc row.
				Dim PC_software As String = "INSERT INTO SoftwarePc (Id_Computer, Id_Software, Advance, Date) VALUES (" & Id_Computer & ", " & Id_Software & ", '" & Escape(RegID) & "', " & DatePC & ");"
				If Not Query_result.ToString.Contains(PC_software) Then
					result &= PC_software
					Logger.Log(Logger.ErrorLevel.LOG_DEBUG, "Add software for Computer n." & Id_Computer & ": " & NameSoftware & ";", 0)
				End If
			End If
		Else
			where.Clear()
			where.Add(RowsNameTable.SoftwarePc.Id_Software, NameSoftware)
			where.Add(RowsNameTable.SoftwarePc.Id_Computer, Id_Computer)

			Dim PC_software As String = String.Empty
			Dim software_sw As String = String.Empty
			ColumnFilter = RowsNameTable.Software.Id_Software & ";"

			' Builds a row for the software_pc table that stores name, vendor and version as text,
			' with DatePC in its New column.
			PC_software = "INSERT INTO software_pc (Id_Computer, NomeSoftware, Vendor, Version, New) VALUES (" & Id_Computer & ", '" & Escape(NameSoftware) & "', '" & Escape(Vendor) & "', '" & Escape(VersionSoftware) & "', " & DatePC & ");"
			' The SoftwarePc insert is built only when a Software id was found; otherwise
			' software_sw stays empty.
			If Id_Software > 0 Then software_sw = "INSERT INTO SoftwarePc (Id_Computer, Id_Software, Advance, Date) VALUES (" & Id_Computer & ", " & Id_Software & ", '" & Escape(RegID) & "', " & DatePC & ");"

			' String.Contains("") is always True, so an empty software_sw is never appended and
			' nothing is logged for it.
			If Not Query_result.ToString.Contains(software_sw) Then
				result &= software_sw
				Logger.Log(Logger.ErrorLevel.LOG_DEBUG, "Add SoftwarePc for Computer n." & Id_Computer & ": " & Id_Software & ";", 0)
			End If
			If Not Query_result.ToString.Contains(PC_software) Then
				result &= PC_software
				Logger.Log(Logger.ErrorLevel.LOG_DEBUG, "Add Software for Computer n." & Id_Computer & ": " & NameSoftware & ";", 0)
			End If
		End If
		Return result
	End Function
	''' <summary>
	''' where is raw filter text, which is passed through ManagementDate.vk before it is placed in
	''' the inner SELECT.
	''' </summary>
	Public Function GetSoftwareT(
		Optional where As String = Nothing,
		Optional order As String = Nothing,
		Optional limit As String = Nothing,
		Optional QueryByName As Boolean = False) As Software()
		Dim Query As String
		Dim strTop As String = String.Empty
		Dim strLimit As String = String.Empty
		If Is_MSSQL Then
			strTop = If(String.IsNullOrWhiteSpace(limit), String.Empty, "TOP(" & limit & ")")
		Else
			strLimit = If(String.IsNullOrWhiteSpace(limit), String.Empty, " LIMIT " & limit)
		End If

		If QueryByName Then
			' By name, every row whose Name occurs among the filtered rows is returned, so all
			' versions of a matching product appear.
			Query = "SELECT " & strTop & " * FROM Software WHERE Name IN (SELECT Name FROM Software"
			If Not String.IsNullOrWhiteSpace(where) Then Query &= " WHERE " & ManagementDate.vk(where, Nothing, False)
			Query &= ")"
		Else
			' Otherwise only the lowest Id for each Name is kept; with rows "Foo" Id 3 and Id 7,
			' only Id 3 is returned.
			Query = "SELECT " & strTop & " * FROM Software WHERE Id IN (SELECT MIN(Id) FROM Software"
			If Not String.IsNullOrWhiteSpace(where) Then Query &= " WHERE " & ManagementDate.vk(where, Nothing, False)
			Query &= " GROUP BY Name)"
		End If


		If Not String.IsNullOrWhiteSpace(order) Then Query &= " ORDER BY " & order
		Query &= strLimit
		Dim ltData As New List(Of Software)
		' get the list
		Using reader = QueryReaderStart(Query, Nothing)

			' Read errors are swallowed, so a failure returns the rows read so far without
			' logging.
			Try
				While reader.Read()
					Dim s = New Software(
												   reader.Item("Id"),
												   reader.Item("Name"),
												   reader.Item("Version"),
												   reader.Item("Vendor"),
												   reader.Item("InstallLocation"),
												   reader.Item("Date")
												  )
					ltData.Add(s)
				End While
			Catch
			End Try
		End Using
		Return ltData.ToArray
	End Function

End Class
