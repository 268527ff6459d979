''' <summary>
''' Maps one row of tblColumnOrder, keyed by class id and column number and carrying a TAG, and
''' reads the evaluation-category rows linked to it through that TAG. Each data method fills one of
''' the SQL template fields with String.Format from the current field values. It then opens its own
''' OleDb connection, runs the command and closes it, so callers set ColumnOrder, TAG and _Class.Id
''' before calling Load, Save, Update or Delete. Load overwrites the fields from the database, while
''' the two process loaders return new objects and leave the fields alone. clsColumnOrderCol holds
''' lists of these rows, fills them with its own queries and admits clsColumnOrder instances alone.
''' </summary>
Public Class clsColumnOrder
    Private wpColumnOrder As UInteger = 0
    Private wpTAG As String = ""
    ''' <summary>
    ''' Starts as a new clsClass so _Class.Id can be set at once; Dispose sets it to Nothing, after
    ''' which every method that reads wpClass.Id throws until _Class is assigned again.
    ''' </summary>
    Private wpClass As New clsClass
    'SQL Code constant members
    Private wpSelectCMD As String = " SELECT    [ColumnNumber] " & _
                                    " ,         [TAG] " & _
                                    " ,         [IdClass] " & _
                                    " FROM      tblColumnOrder " & _
                                    " WHERE     [IdClass] = {0} " & _
                                    " AND       [ColumnNumber] = {1} "

    ''' <summary>
    ''' {1} is placed inside single quotes, so the TAG passed in must have its quotes doubled; {0}
    ''' and {2} are numbers written bare.
    ''' </summary>
    Private wpInsertCMD As String = " INSERT INTO   tblColumnOrder " & _
                                    "               ([ColumnNumber] " & _
                                    " ,              [TAG] " & _
                                    " ,              [IdClass]) " & _
                                    " VALUES       ({0}, '{1}', {2}) "

    ''' <summary>
    ''' {0} to {2} are the values written and {3}, {4} the class id and column number of the row
    ''' matched.
    ''' </summary>
    Private wpUpdateCMD As String = " UPDATE    tblColumnOrder " & _
                                    " SET       [ColumnNumber] = {0} " & _
                                    " ,         [TAG] = '{1}' " & _
                                    " ,         [IdClass] = {2} " & _
                                    " WHERE     [IdClass] = {3} " & _
                                    " AND       [ColumnNumber] = {4} "

    ''' <summary>
    ''' Matches on the same two key columns as the select and update templates.
    ''' </summary>
    Private wpDeleteCMD As String = " DELETE FROM   tblColumnOrder " & _
                                    " WHERE         [IdClass] = {0} " & _
                                    " AND           [ColumnNumber] = {1} "

    ''' <summary>
    ''' Returns the evaluation-category rows of class {0} reached from tblColumnOrder through
    ''' tblClass_Student: a student row must share TAG {1} and the class id with the column-order
    ''' row, and the category row must match that student row on category id, class id and
    ''' idClass_EvaluationCategory. DISTINCT collapses the repeats produced when several student
    ''' rows lead to one category.
    ''' </summary>
    Private wpSelectProcess As String = " SELECT     DISTINCT tblClass_EvaluationCategory.idClass, " & _
                                        "                     tblClass_EvaluationCategory.Weight, " & _
                                        "                     tblClass_EvaluationCategory.idEvaluationCategory, " & _
                                        "                     tblClass_EvaluationCategory.Number, " & _
                                        "                     tblClass_EvaluationCategory.Process " & _
                                        " FROM                tblClass_EvaluationCategory " & _
                                        " INNER JOIN         (tblClass_Student " & _
                                        "                     INNER JOIN          tblColumnOrder " & _
                                        "                     ON                  tblClass_Student.TAG = tblColumnOrder.TAG " & _
                                        "                     AND                 tblClass_Student.idClass = tblColumnOrder.idClass) " & _
                                        " ON                  tblClass_EvaluationCategory.idEvaluationCategory = tblClass_Student.idEvaluationCategory " & _
                                        " AND                 tblClass_EvaluationCategory.idClass = tblClass_Student.idClass " & _
                                        " AND                 tblClass_EvaluationCategory.idClass_EvaluationCategory = tblClass_Student.idClass_EvaluationCategory " & _
                                        " WHERE               tblClass_EvaluationCategory.idClass = {0} " & _
                                        " AND                 tblColumnOrder.TAG = '{1}' "

    ''' <summary>
    ''' Same joins as wpSelectProcess without the TAG condition, so it yields the linked categories
    ''' of class {0} across all tags.
    ''' </summary>
    Private wpSelectProcesses As String = " SELECT     DISTINCT    EC.[idClass] " & _
                                          " ,                      EC.[Weight] " & _
                                          " ,                      EC.[idEvaluationCategory] " & _
                                          " ,                      EC.[Number] " & _
                                          " ,                      EC.[Process] " & _
                                          " FROM                   tblClass_EvaluationCategory As EC " & _
                                          " INNER JOIN           ( tblClass_Student As CS " & _
                                          "                        INNER JOIN          tblColumnOrder As CO " & _
                                          "                        ON                  CS.[TAG] = CO.[TAG]   " & _
                                          " AND    CS.[idClass] = CO.[idClass] )  " & _
                                          " ON                     EC.[idEvaluationCategory] = CS.[idEvaluationCategory] " & _
                                          "  AND  EC.[idClass] = CS.[idClass] " & _
                                          " AND EC.[idClass_EvaluationCategory] = CS.[idClass_EvaluationCategory]" & _
                                          " WHERE                  EC.[idClass]  = {0} "

    Public Property ColumnOrder() As UInteger
        Get
            Return Me.wpColumnOrder
        End Get
        Set(ByVal value As UInteger)
            Me.wpColumnOrder = value
        End Set
    End Property

    Public Property TAG() As String
        Get
            Return Me.wpTAG
        End Get
        Set(ByVal value As String)
            Me.wpTAG = value
        End Set
    End Property

    Public Property _Class() As clsClass
        Get
            Return Me.wpClass
        End Get
        Set(ByVal value As clsClass)
            Me.wpClass = value
        End Set
    End Property

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Resets the fields to their defaults and drops the class reference; Load's error path calls
    ''' it so a failed load leaves no stale key behind.
    ''' </summary>
    Sub Dispose()
        Me.wpColumnOrder = 0
        Me.wpTAG = ""
        Me.wpClass = Nothing
    End Sub

    ''' <summary>
    ''' Reads the row matching wpClass.Id and wpColumnOrder and copies its columns into the fields;
    ''' with _class True it also calls wpClass.Load once the id is set. Class 7 and column 3 give
    ''' WHERE [IdClass] = 7 AND [ColumnNumber] = 3. No matching row leaves the fields as they were,
    ''' and with several rows the last one read wins.
    ''' </summary>
    Public Sub Load(Optional ByVal _class As Boolean = False)
        Dim strSQL As String = ""
        strSQL = Me.wpSelectCMD
        strSQL = String.Format(strSQL, _
                               CStr(Me.wpClass.Id), _
                               CStr(Me.wpColumnOrder))

        Dim oConn As New OleDb.OleDbConnection(clsGeneral.ConnectionString)
        Dim oComm As New OleDb.OleDbCommand(strSQL, oConn)
        Dim oDR As OleDb.OleDbDataReader

        Try
            oConn.Open()
            oComm.CommandType = CommandType.Text
            oDR = oComm.ExecuteReader
            With oDR
                While .Read

                    ' A null column becomes 0 or an empty string; the chosen value is converted
                    ' implicitly to the field type, so a negative or non-numeric value throws here
                    ' and is handled by the Catch.
                    Me.wpColumnOrder = IIf(IsDBNull(oDR("ColumnNumber")), 0, oDR("ColumnNumber"))
                    Me.wpTAG = IIf(IsDBNull(oDR("TAG")), "", oDR("TAG"))
                    Me.wpClass.Id = IIf(IsDBNull(oDR("IdClass")), 0, oDR("IdClass"))
                    If _class Then
                        Me.wpClass.Load()
                    End If
                End While
            End With

            oDR = Nothing
            oConn.Close()
            oConn = Nothing

        Catch ex As Exception
            ' The fields are cleared first, so after a failure the object holds neither the
            ' requested key nor a class; the error is rethrown with the type and method name in
            ' front and the original kept as inner exception.
            Me.Dispose()
            oDR = Nothing
            oComm.Dispose()
            If oConn.State = ConnectionState.Open Then
                oConn.Close()
            End If
            oConn = Nothing

            Throw New Exception(Me.GetType.ToString & ".Load: " & ex.Message, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Runs wpSelectProcess for the current class id and TAG and copies each row into one
    ''' clsClass_EvaluationCategory, so with several rows each overwrites the previous and the
    ''' returned object holds the final row's values. With no rows the caller gets the freshly
    ''' constructed object. Quotes in TAG are doubled first, so A'B becomes 'A''B' in the SQL.
    ''' </summary>
    Public Function LoadProcess() As clsClass_EvaluationCategory

        Dim strSQL As String
        Dim _ClassEvaluationCategory As New clsClass_EvaluationCategory
        strSQL = Me.wpSelectProcess
        strSQL = String.Format(strSQL, _
                               _Class.Id, _
                               Replace(wpTAG, "'", "''"))

        Dim oConn As New OleDb.OleDbConnection(clsGeneral.ConnectionString)
        Dim oComm As New OleDb.OleDbCommand(strSQL, oConn)
        Dim oDR As OleDb.OleDbDataReader

        Try
            oConn.Open()
            oComm.CommandType = CommandType.Text
            oDR = oComm.ExecuteReader
            With oDR
                While .Read

                    _ClassEvaluationCategory.EvaluationCategory.Id = IIf(IsDBNull(oDR("idEvaluationCategory")), 0, oDR("idEvaluationCategory"))
                    _ClassEvaluationCategory.Number = IIf(IsDBNull(oDR("Number")), 0, oDR("Number"))
                    _ClassEvaluationCategory.Process = IIf(IsDBNull(oDR("Process")), 0, oDR("Process"))
                    _ClassEvaluationCategory.Weight = IIf(IsDBNull(oDR("Weight")), 0, oDR("Weight"))
                    _ClassEvaluationCategory._Class.Id = IIf(IsDBNull(oDR("idClass")), 0, oDR("idClass"))


                End While
            End With

            oConn.Close()
            oComm.Dispose()
            oDR.Close()
            Return _ClassEvaluationCategory

        Catch ex As Exception
            ' On failure the partly filled object is discarded and the error rethrown, so the
            ' caller receives either a result or an exception.
            If oConn.State = ConnectionState.Open Then
                oConn.Close()
            End If
            _ClassEvaluationCategory = Nothing
            oConn = Nothing
            oComm = Nothing
            oDR = Nothing

            Throw New Exception(Me.GetType.ToString & ".LoadProcess: " & ex.Message, ex)
        End Try

    End Function

    ''' <summary>
    ''' Maps rows like LoadProcess but from wpSelectProcesses, which ignores TAG. Each row becomes a
    ''' separate entry of a new collection, so the result has one entry per distinct row and is
    ''' empty, not Nothing, when nothing matches.
    ''' </summary>
    Public Function LoadProcessbyaClass() As clsClass_EvaluationCategoryCol

        Dim strSQL As String
        Dim _EvaluationCategoryCol As New clsClass_EvaluationCategoryCol
        Dim _ClassEvaluationCategory As clsClass_EvaluationCategory

        strSQL = Me.wpSelectProcesses
        strSQL = String.Format(strSQL, _
                               _Class.Id)

        Dim oConn As New OleDb.OleDbConnection(clsGeneral.ConnectionString)
        Dim oComm As New OleDb.OleDbCommand(strSQL, oConn)
        Dim oDR As OleDb.OleDbDataReader

        Try
            oConn.Open()
            oComm.CommandType = CommandType.Text
            oDR = oComm.ExecuteReader
            With oDR
                While .Read

                    ' Creating the object inside the loop gives each added entry its own instance
                    ' instead of one shared object rewritten per row.
                    _ClassEvaluationCategory = New clsClass_EvaluationCategory

                    _ClassEvaluationCategory.EvaluationCategory.Id = IIf(IsDBNull(oDR("idEvaluationCategory")), 0, oDR("idEvaluationCategory"))
                    _ClassEvaluationCategory.Number = IIf(IsDBNull(oDR("Number")), 0, oDR("Number"))
                    _ClassEvaluationCategory.Process = IIf(IsDBNull(oDR("Process")), 0, oDR("Process"))
                    _ClassEvaluationCategory.Weight = IIf(IsDBNull(oDR("Weight")), 0, oDR("Weight"))
                    _ClassEvaluationCategory._Class.Id = IIf(IsDBNull(oDR("idClass")), 0, oDR("idClass"))


                    _EvaluationCategoryCol.Add(_ClassEvaluationCategory)
                    _ClassEvaluationCategory = Nothing

                End While
            End With

            oConn.Close()
            oComm.Dispose()
            oDR.Close()
            Return _EvaluationCategoryCol

        Catch ex As Exception
            If oConn.State = ConnectionState.Open Then
                oConn.Close()
            End If
            _EvaluationCategoryCol = Nothing
            oConn = Nothing
            oComm = Nothing
            oDR = Nothing

            Throw New Exception(Me.GetType.ToString & ".LoadProcess: " & ex.Message, ex)
        End Try

    End Function

    ''' <summary>
    ''' Inserts a row from the current fields through wpInsertCMD without checking for an existing
    ''' row with the same class and column; ExistsRecord can decide beforehand between Save and
    ''' Update. The SQL is built before the Try, so a Nothing wpClass throws without the method
    ''' prefix.
    ''' </summary>
    Public Sub Save()

        Dim strSQL As String = String.Format(Me.wpInsertCMD, _
                                       CStr(Me.wpColumnOrder), _
                                       Replace(Me.wpTAG, "'", "''"), _
                                       CStr(Me.wpClass.Id))

        Dim oConn As New OleDb.OleDbConnection(clsGeneral.ConnectionString)
        Dim oComm As New OleDb.OleDbCommand(strSQL, oConn)

        Try
            oConn.Open()
            oComm.CommandType = CommandType.Text
            oComm.ExecuteNonQuery()
            oComm.Dispose()
            oConn.Close()
            oConn.Dispose()
            oConn = Nothing

        Catch ex As Exception
            oComm.Dispose()
            If oConn.State = ConnectionState.Open Then
                oConn.Close()
            End If
            oConn.Dispose()
            oConn = Nothing

            Throw New Exception(Me.GetType.ToString & ".Save: " & ex.Message, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Both the SET values and the WHERE key come from the current fields, so it rewrites the row
    ''' whose class id and column number equal the current ones. Class 7, column 3, TAG X gives SET
    ''' [ColumnNumber] = 3, [TAG] = 'X', [IdClass] = 7 WHERE [IdClass] = 7 AND [ColumnNumber] = 3,
    ''' which in effect changes TAG alone.
    ''' </summary>
    Public Sub Update()

        Dim strSQL As String = String.Format(Me.wpUpdateCMD, _
                                       Me.wpColumnOrder, _
                                       Replace(Me.wpTAG, "'", "''"), _
                                       Me.wpClass.Id, _
                                       Me.wpClass.Id, _
                                       Me.wpcolumnorder)

        Dim oConn As New OleDb.OleDbConnection(clsGeneral.ConnectionString)
        Dim oComm As New OleDb.OleDbCommand(strSQL, oConn)

        Try
            oConn.Open()
            oComm.CommandType = CommandType.Text
            oComm.ExecuteNonQuery()
            oComm.Dispose()
            oConn.Close()
            oConn.Dispose()
            oConn = Nothing

        Catch ex As Exception
            oComm.Dispose()
            If oConn.State = ConnectionState.Open Then
                oConn.Close()
            End If
            oConn.Dispose()
            oConn = Nothing

            Throw New Exception(Me.GetType.ToString & ".Update: " & ex.Message, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Removes the row keyed by the current class id and column number; when no row matches,
    ''' ExecuteNonQuery affects nothing and no error is raised.
    ''' </summary>
    Public Sub Delete()
        Dim strSQL As String = String.Format(Me.wpDeleteCMD, Me.wpClass.Id, Me.wpColumnOrder)
        Dim oConn As New OleDb.OleDbConnection(clsGeneral.ConnectionString)
        Dim oComm As New OleDb.OleDbCommand(strSQL, oConn)

        Try
            oConn.Open()
            oComm.CommandType = CommandType.Text
            oComm.ExecuteNonQuery()
            oComm.Dispose()
            oConn.Close()
            oConn.Dispose()
            oConn = Nothing

        Catch ex As Exception
            oComm.Dispose()
            If oConn.State = ConnectionState.Open Then
                oConn.Close()
            End If
            oConn.Dispose()
            oConn = Nothing

            Throw New Exception(Me.GetType.ToString & ".Update: " & ex.Message, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Checks for a row with the given class id and column number without using or changing this
    ''' object's fields. The return value starts False and becomes True when the first row has a
    ''' non-null IdClass; no row leaves it False. Any exception, a failed connection included, is
    ''' reported as False, so False covers both an absent row and an unreadable database. A stored
    ''' row for (7, 3) gives True.
    ''' </summary>
    Public Function ExistsRecord(ByVal _Id As UInteger, ByVal _colNumber As UInteger) As Boolean

        Dim strSQL As String = String.Format(Me.wpSelectCMD, _
                                       _Id, _
                                       _colNumber)

        Dim oConn As New OleDb.OleDbConnection(clsGeneral.ConnectionString)
        Dim oComm As New OleDb.OleDbCommand(strSQL, oConn)
        Dim oDR As OleDb.OleDbDataReader

        Try
            oConn.Open()
            oComm.CommandType = CommandType.Text
            oDR = oComm.ExecuteReader()
            With oDR
                While .Read
                    If IsDBNull(oDR("IdClass")) Then
                        ExistsRecord = False
                    Else
                        ExistsRecord = True
                    End If
                    ' The first row decides the answer, so the loop stops after it.
                    Exit While
                End While
            End With

            oDR.Close()
            oDR = Nothing
            oComm.Dispose()
            oComm = Nothing
            If oConn.State = ConnectionState.Open Then
                oConn.Close()
            End If
            oConn.Dispose()
            oConn = Nothing

        Catch ex As Exception
            ' Errors become False here instead of being rethrown like in the other methods.
            Return False

        End Try

    End Function
End Class

''' <summary>
''' Typed list of clsColumnOrder on CollectionBase, whose inner List calls the hooks below on each
''' change. It fills itself from tblColumnOrder, either the whole table or rows filtered by the
''' write-only ColumnOrder, TAG and IdClass values.
''' </summary>
Public Class clsColumnOrderCol
    Inherits CollectionBase

    Default Public Property Item(ByVal index As Integer) As clsColumnOrder
        Get
            ' The stored object is cast back; an index outside the list throws from the underlying
            ' list.
            Return CType(List(index), clsColumnOrder)
        End Get
        Set(ByVal value As clsColumnOrder)
            List(index) = value
        End Set
    End Property

    Public Function Add(ByVal value As clsColumnOrder) As Integer
        ' Returns the position at which the item was placed.
        Return (List.Add(value))
    End Function

    Public Function indexof(ByVal value As clsColumnOrder) As Integer
        Return (List.IndexOf(value))
    End Function

    Public Sub Remove(ByVal value As clsColumnOrder)
        ' CollectionBase throws ArgumentException when the item is not in the list.
        List.Remove(Value)
    End Sub

    Public Function Contains(ByVal Value As clsColumnOrder) As Boolean
        Return (List.Contains(Value))
    End Function

    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        ' The runtime type is compared with the type looked up by the name GarneTo.clsColumnOrder,
        ' so exact instances pass and an instance of a derived class is rejected.
        If Not value.GetType Is System.Type.GetType("GarneTo.clsColumnOrder") Then
            Throw New ArgumentException("Value must be of type clsColumnOrder.", "value")
        End If
    End Sub

    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        If Not value.GetType Is System.Type.GetType("GarneTo.clsColumnOrder") Then
            Throw New ArgumentException("Value must be of type clsColumnOrder.", "value")
        End If
    End Sub

    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        If Not newValue.GetType Is System.Type.GetType("GarneTo.clsColumnOrder") Then
            Throw New ArgumentException("newValue must be of type clsColumnOrder.", "newValue")
        End If
    End Sub

    Protected Overrides Sub OnValidate(ByVal value As Object)
        ' CollectionBase calls this before insert, remove and set, so the type check runs ahead of
        ' the other hooks; it replaces the base null check, and a null value makes GetType throw
        ' instead.
        If Not value.GetType Is System.Type.GetType("GarneTo.clsColumnOrder") Then
            Throw New ArgumentException("value must be of type clsColumnOrder.")
        End If
    End Sub

    ''' <summary>
    ''' The three write-only properties feed LoadBy alone; set the value before calling LoadBy with
    ''' the matching flag.
    ''' </summary>
    Public WriteOnly Property ColumnOrder() As UInteger
        Set(ByVal Value As UInteger)
            Me.wpColumnOrder = Value
        End Set
    End Property

    Public WriteOnly Property TAG() As String
        Set(ByVal Value As String)
            Me.wpTAG = Value
        End Set
    End Property

    Public WriteOnly Property IdClass() As UInteger
        Set(ByVal Value As UInteger)
            Me.wpIdClass = Value
        End Set
    End Property

    ''' <summary>
    ''' Filter values for LoadBy; 0 and an empty string apply when a flag is set but the property
    ''' was never assigned.
    ''' </summary>
    Private wpColumnOrder As UInteger = 0
    Private wpTAG As String = ""
    Private wpIdClass As UInteger = 0

    ''' <summary>
    ''' No WHERE clause, so Load reads the whole table.
    ''' </summary>
    Private wpSelectCMD As String = " SELECT    [ColumnNumber] , " & _
                                    "         [TAG] , " & _
                                    "         [IdClass] " & _
                                    " FROM      tblColumnOrder "

    ''' <summary>
    ''' {0} receives the whole condition built by LoadBy.
    ''' </summary>
    Private wpSelectByCMD As String = " SELECT      [ColumnNumber] , " & _
                                      "           [TAG] , " & _
                                      "           [IdClass] " & _
                                      " FROM        tblColumnOrder " & _
                                      " WHERE       {0} "

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Appends one clsColumnOrder per table row with its key and TAG copied; the class itself is
    ''' not loaded. The list is not cleared first, so a second call adds duplicate entries.
    ''' </summary>
    Public Sub Load()
        Dim strSQL As String = ""
        strSQL = Me.wpSelectCMD

        Dim oConn As New OleDb.OleDbConnection(clsGeneral.ConnectionString)
        Dim oComm As New OleDb.OleDbCommand(strSQL, oConn)
        Dim oDR As OleDb.OleDbDataReader

        Try

            oConn.Open()
            oComm.CommandType = CommandType.Text
            oDR = oComm.ExecuteReader
            With oDR

                While .Read

                    Dim _ColumnOrder As New clsColumnOrder
                    _ColumnOrder.ColumnOrder = IIf(IsDBNull(oDR("ColumnNumber")) = True, 0, oDR("ColumnNumber"))
                    _ColumnOrder.TAG = IIf(IsDBNull(oDR("TAG")) = True, "", oDR("TAG"))
                    _ColumnOrder._Class.Id = IIf(IsDBNull(oDR("IdClass")) = True, 0, oDR("IdClass"))

                    Me.Add(_ColumnOrder)
                    _ColumnOrder = Nothing

                End While
            End With

            oDR = Nothing
            oConn.Close()
            oConn = Nothing

        Catch ex As Exception
            oDR = Nothing
            oComm.Dispose()
            If oConn.State = ConnectionState.Open Then
                oConn.Close()
            End If
            oConn = Nothing

            Throw New Exception(Me.GetType.ToString & ".Load: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Each flag adds the filter for its stored value. strWhere starts as " 1 = 1 " so every filter
    ''' can be appended with AND, and no flags still give a valid condition matching all rows.
    ''' ColumnNumber and IdClass match exactly, TAG matches as a substring with quotes doubled:
    ''' ColumnOrder 3, TAG A and flags (True, True, False) give WHERE 1 = 1 AND ColumnNumber = 3 AND
    ''' TAG LIKE '%A%'. Results are appended to existing entries.
    ''' </summary>
    Public Sub LoadBy(Optional ByVal _ColumnOrder As Boolean = False, Optional ByVal _TAG As Boolean = False, Optional ByVal _IdClass As Boolean = False)
        Dim strWhere As String = " 1 = 1 "
        Dim strSQL As String = ""

        If _ColumnOrder Then
            strWhere = strWhere & " AND ColumnNumber = " & Me.wpColumnOrder
        End If

        If _TAG Then
            strWhere = strWhere & " AND TAG LIKE '%" & Me.wpTAG.Replace("'", "''") & "%'"
        End If

        If _IdClass Then
            strWhere = strWhere & " AND IdClass = " & Me.wpIdClass
        End If

        strSQL = Me.wpSelectByCMD
        strSQL = String.Format(strSQL, strWhere)

        Dim oConn As New OleDb.OleDbConnection(clsGeneral.ConnectionString)
        Dim oComm As New OleDb.OleDbCommand(strSQL, oConn)
        Dim oDR As OleDb.OleDbDataReader

        Try

            oConn.Open()
            oComm.CommandType = CommandType.Text
            oDR = oComm.ExecuteReader
            With oDR

                While .Read

                    ' A new object per row gives each entry its own instance.
                    Dim oColumnOrder As New clsColumnOrder
                    oColumnOrder.ColumnOrder = IIf(IsDBNull(oDR("ColumnNumber")) = True, 0, oDR("ColumnNumber"))
                    oColumnOrder.TAG = IIf(IsDBNull(oDR("TAG")) = True, "", oDR("TAG"))
                    oColumnOrder._Class.Id = IIf(IsDBNull(oDR("IdClass")) = True, 0, oDR("IdClass"))

                    Me.Add(oColumnOrder)
                    oColumnOrder = Nothing

                End While
            End With

            oDR = Nothing
            oConn.Close()
            oConn = Nothing

        Catch ex As Exception
            oDR = Nothing
            oComm.Dispose()
            If oConn.State = ConnectionState.Open Then
                oConn.Close()
            End If
            oConn = Nothing

            Throw New Exception(Me.GetType.ToString & ".LoadBy: " & ex.Message, ex)
        End Try
    End Sub

End Class
