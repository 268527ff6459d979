' Represents one row of tblClass_Student, which links a class, a student, an evaluation category
' and a class-evaluation-category entry, and carries a TAG text and a Weight. The related objects
' and the scalar fields form the state that every command reads. Load fills that state from a row
' matched by the current class and student ids plus optional filters. Save, Update, UpdateBy and
' Delete build their SQL from the same state. Numeric ids and weights are formatted into the SQL
' text, while TAG always travels as a positional OLE DB parameter.
Imports System.Data.OleDb
Public Class clsClass_Student
    
#Region " Propiedades "
    ''' <summary>
    ''' Each field starts with a fresh instance, so callers can set the Id properties used in the
    ''' SQL directly, without assigning objects first.
    ''' </summary>
    Private wpClass_EvaluationCategory As New clsClass_EvaluationCategory
    Private wpClass As New clsClass
    Private wpStudent As New clsStudent
    Private wpEvaluationCategory As New clsEvaluationCategory
    Private wpTAG As String = ""
    Private wpWeight As Double = 0

    Public Property Class_EvaluationCategory() As clsClass_EvaluationCategory
        Get
            Return wpClass_EvaluationCategory
        End Get
        Set(ByVal value As clsClass_EvaluationCategory)
            wpClass_EvaluationCategory = value
        End Set
    End Property
    Public Property _Class() As clsClass
        Get
            Return wpClass
        End Get
        Set(ByVal value As clsClass)
            wpClass = value
        End Set
    End Property
    Public Property Student() As clsStudent
        Get
            Return wpStudent
        End Get
        Set(ByVal value As clsStudent)
            wpStudent = value
        End Set
    End Property
    Public Property EvaluationCategory() As clsEvaluationCategory
        Get
            Return wpEvaluationCategory
        End Get
        Set(ByVal value As clsEvaluationCategory)
            wpEvaluationCategory = value
        End Set
    End Property
    Public Property TAG() As String
        Get
            Return wpTAG
        End Get
        Set(ByVal value As String)
            wpTAG = value
        End Set
    End Property
    Public Property Weight() As Double
        Get
            Return wpWeight
        End Get
        Set(ByVal value As Double)
            wpWeight = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Load appends its own WHERE text to this statement, which is why it ends without a clause.
    ''' </summary>
    Private wpSelectCMD As String = " SELECT [idClass_EvaluationCategory] " & _
                                    " ,      [idClass] " & _
                                    " ,      [IdStudent] " & _
                                    " ,      [IdEvaluationCategory] " & _
                                    " ,      [TAG] " & _
                                    " ,      [Weight] " & _
                                    " FROM    tblClass_Student "

    ''' <summary>
    ''' Save fills {0} to {4} with numbers or the literal NULL. The ? in the TAG slot is bound by
    ''' position to the single parameter Save adds.
    ''' </summary>
    Private wpInsertCMD As String = " INSERT INTO tblClass_Student " & _
                                    "            ([idClass_EvaluationCategory] " & _
                                    " ,           [idClass] " & _
                                    " ,           [IdStudent] " & _
                                    " ,           [IdEvaluationCategory] " & _
                                    " ,           [TAG] " & _
                                    " ,           [Weight]) " & _
                                    " VALUES      ({0}, {1}, {2}, {3}, ?, {4}) "

    ''' <summary>
    ''' Update fills {1} and {4} from the same id, 0 standing for a stored NULL as in Save. Because of
    ''' this, the SET of idEvaluationCategory never changes its stored value.
    ''' </summary>
    Private wpUpdateCMD As String = " UPDATE tblClass_Student " & _
                                    " SET    [Weight] = {0} " & _
                                    " ,      [idEvaluationCategory] = {1} " & _
                                    " ,      [TAG] = ?  " & _
                                    " WHERE  [idClass] = {2} " & _
                                    " AND    [IdStudent] = {3} " & _
                                    " AND    IIf(isnull([idEvaluationCategory]), 0, [idEvaluationCategory]) = {4} " & _
                                    " AND    [idClass_EvaluationCategory] = {5} "
    ''' <summary>
    ''' Delete fills {2} with the raw category id, so 0 targets rows whose stored category is NULL,
    ''' exactly as the WHERE of the update statement does.
    ''' </summary>
    Private wpDeleteCMD As String = " DELETE FROM   tblClass_Student " & _
                                    " WHERE         [idClass] = {0} " & _
                                    " AND           [IdStudent] = {1} " & _
                                    " AND           IIf(isnull([idEvaluationCategory]), 0, [idEvaluationCategory]) = {2} " & _
                                    " AND           [idClass_EvaluationCategory] = {3} "
    ''' <summary>
    ''' {1} receives the condition text that UpdateBy assembles. Only Weight is changed.
    ''' </summary>
    Private wpUpdateByCMD As String = " UPDATE tblClass_Student " & _
                                      " SET    [Weight] = {0} " & _
                                      " WHERE  {1} "

    ''' <summary>
    ''' Resets every field to a new empty instance and releases nothing. Load calls it on failure so
    ''' that no partly read row is left behind.
    ''' </summary>
    Public Sub Dispose()
        wpClass_EvaluationCategory = New clsClass_EvaluationCategory
        wpClass = New clsClass
        wpStudent = New clsStudent
        wpEvaluationCategory = New clsEvaluationCategory
        wpTAG = ""
        wpWeight = 0
    End Sub
    ''' <summary>
    ''' The two flags choose which extra ids join the class and student filter, and the four
    ''' branches cover every combination.
    ''' </summary>
    Public Sub Load(Optional ByVal _IdEvaluationCategory As Boolean = False, Optional ByVal _IdClass_EvaluationCategory As Boolean = False)
        Dim _where As String = " WHERE     idClass = {0}  AND       idStudent = {1} "
        ' Example: class 3, student 12, category 5 and only the first flag give WHERE idClass = 3
        ' AND idStudent = 12 AND idEvaluationCategory = 5.
        If _IdEvaluationCategory = True And _IdClass_EvaluationCategory = False Then
            _where = _where & " AND       idEvaluationCategory = {2} "
            _where = String.Format(_where, wpClass.Id, wpStudent.Id, wpEvaluationCategory.Id)
        ElseIf _IdEvaluationCategory = False And _IdClass_EvaluationCategory = True Then
            _where = _where & " AND       idClass_EvaluationCategory = {2} "
            _where = String.Format(_where, wpClass.Id, wpStudent.Id, wpClass_EvaluationCategory.Id)
        ElseIf _IdEvaluationCategory = True And _IdClass_EvaluationCategory = True Then
            _where = _where & " AND       idEvaluationCategory = {2} "
            _where = _where & " AND       idClass_EvaluationCategory = {3} "

            _where = String.Format(_where, wpClass.Id, wpStudent.Id, wpEvaluationCategory.Id, wpClass_EvaluationCategory.Id)

        ElseIf _IdEvaluationCategory = False And _IdClass_EvaluationCategory = False Then
            _where = String.Format(_where, wpClass.Id, wpStudent.Id)

        End If

        Dim _Sql As String = wpSelectCMD & _where

        Dim cnn As New OleDbConnection(clsGeneral.ConnectionString)
        Dim cmd As New OleDbCommand(_Sql, cnn)
        Dim dr As OleDbDataReader

        Try
            cnn.Open()
            cmd.CommandType = CommandType.Text
            dr = cmd.ExecuteReader
            With dr
                ' Each row is copied over the same fields, so when several rows match, the last
                ' row read remains. With no match, every field keeps its earlier value.
                Do While .Read
                    ' A related object is reloaded only when its id column is not NULL. Otherwise
                    ' it keeps its prior state.
                    If Not IsDBNull(.Item("idClass_EvaluationCategory")) Then
                        wpClass_EvaluationCategory.Id = .Item("idClass_EvaluationCategory")
                        ' Its Load filters on the class and category ids as well as its own.
                        wpClass_EvaluationCategory._Class.Id = IIf(IsDBNull(.Item("idClass")), 0, .Item("idClass"))
                        wpClass_EvaluationCategory.EvaluationCategory.Id = IIf(IsDBNull(.Item("idEvaluationCategory")), 0, .Item("idEvaluationCategory"))
                        wpClass_EvaluationCategory.Load()
                    End If
                    If Not IsDBNull(.Item("idClass")) Then
                        wpClass.Id = .Item("idClass")
                        wpClass.Load()
                    End If
                    If Not IsDBNull(.Item("idStudent")) Then
                        wpStudent.Id = .Item("idStudent")
                        wpStudent.Load()
                    End If
                    If Not IsDBNull(.Item("idEvaluationCategory")) Then
                        wpEvaluationCategory.Id = .Item("idEvaluationCategory")
                        wpEvaluationCategory.Load()
                    End If
                    ' NULL TAG and NULL Weight come back as empty text and 0, the same values that
                    ' Save turns back into NULL.
                    wpTAG = IIf(IsDBNull(.Item("TAG")), "", .Item("TAG"))
                    wpWeight = IIf(IsDBNull(.Item("Weight")), 0, .Item("Weight"))
                Loop
                .Close()
            End With
            cnn.Close()
            cnn.Dispose()
            cnn = Nothing
        Catch ex As Exception
            ' Clears the partly loaded state before rethrowing, so the caller sees blank fields
            ' rather than a mix of old and new values.
            Me.Dispose()
            dr = Nothing
            cmd.Dispose()
            If cnn.State = ConnectionState.Open Then cnn.Close()
            cnn.Dispose()
            cnn = Nothing
            Throw New Exception(Me.GetType.ToString & ".Load: " & ex.Message, ex)
        End Try

    End Sub
    ''' <summary>
    ''' Inserts a new row from the current state without checking whether a row with the same ids
    ''' already exists.
    ''' </summary>
    Public Sub Save()
        Dim _Sql As String = wpInsertCMD
        ' The invariant culture keeps a decimal point in the Weight literal. Example: ids 4, 3 and
        ' 12, category 0 and Weight 0.75 give VALUES (4, 3, 12, NULL, ?, 0.75).
        _Sql = String.Format(System.Globalization.CultureInfo.InvariantCulture, _Sql, wpClass_EvaluationCategory.Id, wpClass.Id, wpStudent.Id, IIf(wpEvaluationCategory.Id = 0, "NULL", wpEvaluationCategory.Id), IIf(wpWeight = 0, "NULL", wpWeight))
        Dim cnn As New OleDbConnection(clsGeneral.ConnectionString)
        Dim cmd As New OleDbCommand(_Sql, cnn)
        ' OLE DB binds parameters by position, so the name is not used and this value fills the
        ' only ?. An empty TAG is stored as NULL.
        cmd.Parameters.AddWithValue("@TAG", IIf(wpTAG = "", DBNull.Value, wpTAG))
        Try
            cnn.Open()
            cmd.CommandType = CommandType.Text
            cmd.ExecuteNonQuery()
            cmd.Dispose()
            cnn.Close()
            cnn.Dispose()
            _Sql = ""
            cnn = Nothing
        Catch ex As Exception
            cmd.Dispose()
            If cnn.State = ConnectionState.Open Then cnn.Close()
            cnn.Dispose()
            _Sql = ""
            cnn = Nothing
            Throw New Exception(Me.GetType.ToString & ".Save: " & ex.Message, ex)
        End Try
    End Sub
    Public Sub Update()
        Dim _Sql As String = wpUpdateCMD
        ' Unlike Save, Weight is written as a number even when it is 0. The WHERE finds the row by
        ' class, student, category and class-evaluation-category ids, so these must still hold the
        ' values the row was saved or loaded with.
        _Sql = String.Format(System.Globalization.CultureInfo.InvariantCulture, _Sql, wpWeight, IIf(wpEvaluationCategory.Id = 0, "NULL", wpEvaluationCategory.Id), wpClass.Id, wpStudent.Id, wpEvaluationCategory.Id, wpClass_EvaluationCategory.Id)
        Dim cnn As New OleDbConnection(clsGeneral.ConnectionString)
        Dim cmd As New OleDbCommand(_Sql, cnn)
        ' A Nothing TAG becomes empty text. Unlike in Save, empty text is stored as it is and not
        ' as NULL.
        cmd.Parameters.AddWithValue("@TAG", If(wpTAG, ""))
        Try
            cnn.Open()
            cmd.CommandType = CommandType.Text
            cmd.ExecuteNonQuery()
            cmd.Dispose()
            cnn.Close()
            cnn.Dispose()
            _Sql = ""
            cnn = Nothing
        Catch ex As Exception
            cmd.Dispose()
            If cnn.State = ConnectionState.Open Then cnn.Close()
            cnn.Dispose()
            _Sql = ""
            cnn = Nothing
            Throw New Exception(Me.GetType.ToString & ".Update: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets Weight on every row that matches all the chosen ids and the TAG. With no flag True, the
    ''' " 1 = 1 " condition makes it update every row in the table.
    ''' </summary>
    Public Sub UpdateBy(Optional ByVal _IdClass_EvaluationCategory As Boolean = False, Optional ByVal _IdClass As Boolean = False, Optional ByVal _IdStudent As Boolean = False, Optional ByVal _IdEvaluationCategory As Boolean = False, Optional ByVal _TAG As Boolean = False)

        Dim _sql As String
        ' Example: class 3, Weight 1.5 and _IdClass:=True give SET [Weight] = 1.5 WHERE 1 = 1 AND
        ' IdClass = 3.
        Dim _where As String = " 1 = 1 "
        _sql = wpUpdateByCMD

        If _IdClass_EvaluationCategory Then _where += " AND idClass_EvaluationCategory = " & wpClass_EvaluationCategory.Id
        If _IdClass Then _where += " AND IdClass = " & wpClass.Id
        If _IdStudent Then _where += " AND IdStudent = " & wpStudent.Id
        If _IdEvaluationCategory Then _where += " AND IdEvaluationCategory = " & wpEvaluationCategory.Id
        ' TAG is compared through a ? marker. The matching parameter is added further on only
        ' under the same flag, so the number of markers and values stays equal.
        If _TAG Then _where += " AND TAG = ?"

        ' The invariant culture matters only for the Weight literal, because the id conditions
        ' were already turned into digits when they were appended.
        _sql = String.Format(System.Globalization.CultureInfo.InvariantCulture, _sql, wpWeight, _where)


        Dim cnn As New OleDbConnection(clsGeneral.ConnectionString)
        Dim cmd As New OleDbCommand(_sql, cnn)
        If _TAG Then cmd.Parameters.AddWithValue("@TAG", wpTAG.ToString())
        Try
            cnn.Open()
            cmd.CommandType = CommandType.Text
            cmd.ExecuteNonQuery()
            cmd.Dispose()
            cnn.Close()
            cmd = Nothing
            cnn = Nothing
        Catch ex As Exception
            cmd.Dispose()
            If cnn.State = ConnectionState.Open Then cnn.Close()
            cmd = Nothing
            cnn = Nothing
            Throw New Exception(Me.GetType.ToString & ".UpdateBy: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the row by the same four ids that Update matches on. When no row matches,
    ''' ExecuteNonQuery affects nothing and no error is raised.
    ''' </summary>
    Public Sub Delete()
        Dim _Sql As String = wpDeleteCMD
        _Sql = String.Format(_Sql, wpClass.Id, wpStudent.Id, wpEvaluationCategory.Id, wpClass_EvaluationCategory.Id)
        Dim cnn As New OleDbConnection(clsGeneral.ConnectionString)
        Dim cmd As New OleDbCommand(_Sql, cnn)
        Try
            cnn.Open()
            cmd.CommandType = CommandType.Text
            cmd.ExecuteNonQuery()
            cmd.Dispose()
            cnn.Close()
            cnn.Dispose()
            _Sql = ""
            cnn = Nothing
        Catch ex As Exception
            cmd.Dispose()
            If cnn.State = ConnectionState.Open Then cnn.Close()
            cnn.Dispose()
            _Sql = ""
            cnn = Nothing
            Throw New Exception(Me.GetType.ToString & ".Update: " & ex.Message, ex)
        End Try
    End Sub
End Class
