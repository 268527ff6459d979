' Maps one row of tblSubject onto private fields: a subject name, four difficulty levels (basic,
' intermediate, advanced, complex) that each have a proportion, a weight and a wait time, and an
' OutOfUse flag. Load fills the fields by id and LoadBy fills them by name. Save inserts the
' fields as a new row and returns the highest id in the table, Update writes them back to the row
' with the current id, and Delete marks the subject, its themes and their subthemes as out of use
' in one transaction. Every method builds its SQL by String.Format over the template fields below
' and opens and closes its own OleDb connection, so the fields are the only state shared between
' calls. Id must be set, or LoadBy run, before Load, Update or Delete.
Imports System.Data.OleDb
Imports System.Globalization

''' <summary>
''' Rows are never physically removed here; a subject counts as deleted when its OutOfUse column is
''' TRUE.
''' </summary>
Public Class clsSubject
    ''' <summary>
    ''' Key of the tblSubject row. It is zero after New or Dispose, it fills {0} in the select and
    ''' delete templates and {13} in the update template, and Save does not change it.
    ''' </summary>
    Private wpId As UInteger
    Private wpSubjectName As String
    ''' <summary>
    ''' Proportions are Single values that Save and Update format with the invariant culture, so
    ''' 0.25 is written as 0.25 whatever the machine's decimal separator.
    ''' </summary>
    Private wpProportionBasicQuestions As Single
    ''' <summary>
    ''' Weights are Byte, so only 0 to 255 fit; a stored value of 300 fails conversion in Load and
    ''' surfaces as the wrapped exception.
    ''' </summary>
    Private wpWeightBasicQuestion As Byte
    ''' <summary>
    ''' Wait times default to 1 rather than 0 in New, in Dispose, and when the column is null in
    ''' Load or LoadBy.
    ''' </summary>
    Private wpWaitTimeBasicQuestion As Integer
    Private wpProportionIntermediateQuestions As Single
    Private wpWeightIntermediateQuestion As Byte
    Private wpWaitTimeIntermediateQuestion As Integer
    Private wpProportionAdvancedQuestions As Single
    Private wpWeightAdvancedQuestion As Byte
    Private wpWaitTimeAdvancedQuestion As Integer
    Private wpProportionComplexQuestions As Single
    Private wpWeightComplexQuestion As Byte
    Private wpWaitTimeComplexQuestion As Integer
    ''' <summary>
    ''' Only read from the database; none of the insert or update templates write this flag.
    ''' </summary>
    Private wpOutOfUse As Boolean
    ''' <summary>
    ''' Thirteen placeholders. {0} sits inside quotes, so the name must already have its single
    ''' quotes doubled, and {1} to {12} go in unquoted as numbers. idSubject and OutOfUse are not
    ''' listed, so the table supplies their values.
    ''' </summary>
    Private wpInsertQry As String = _
        " INSERT INTO " + _
        "   tblSubject ([SubjectName] " + _
        " ,                          [ProportionBasicQuestions] " + _
        " ,                          [WeightBasicQuestion] " + _
        " ,                          [WaitTimeBasicQuestion] " + _
        " ,                          [ProportionIntermediateQuestions] " + _
        " ,                          [WeightIntermediateQuestion] " + _
        " ,                          [WaitTimeIntermediateQuestion] " + _
        " ,                          [ProportionAdvancedQuestions] " + _
        " ,                          [WeightAdvancedQuestion] " + _
        " ,                          [WaitTimeAdvancedQuestion] " + _
        " ,                          [ProportionComplexQuestions] " + _
        " ,                          [WeightComplexQuestion] " + _
        " ,                          [WaitTimeComplexQuestion]) " + _
        " VALUES " + _
        "        ('{0}',{1},{2},{3},{4},{5},{6},{7},{8},{9},{10},{11},{12}) "
    ''' <summary>
    ''' Soft delete: the row stays in the table, and because the select by id filters on OutOfUse =
    ''' FALSE, Load no longer finds it.
    ''' </summary>
    Private wpDeleteQry As String = _
        " UPDATE " + _
        "   tblSubject " + _
        " SET " + _
        "      [OutOfUse] = TRUE " + _
        " WHERE " + _
        "    [idSubject] = {0}"
    ''' <summary>
    ''' Placeholders {0} to {12} follow the insert order and {13} is the id. OutOfUse is not set, so
    ''' Update cannot bring a deleted subject back into use.
    ''' </summary>
    Private wpUpdateQry As String = _
        " UPDATE " + _
        "    tblSubject " + _
        " SET " + _
        "       [SubjectName] = '{0}' " + _
        " ,          [ProportionBasicQuestions] = {1} " + _
        " ,          [WeightBasicQuestion] = {2} " + _
        " ,          [WaitTimeBasicQuestion] = {3} " + _
        " ,          [ProportionIntermediateQuestions] = {4} " + _
        " ,          [WeightIntermediateQuestion] = {5} " + _
        " ,          [WaitTimeIntermediateQuestion] = {6} " + _
        " ,          [ProportionAdvancedQuestions] = {7} " + _
        " ,          [WeightAdvancedQuestion] = {8} " + _
        " ,          [WaitTimeAdvancedQuestion] = {9} " + _
        " ,          [ProportionComplexQuestions] = {10} " + _
        " ,          [WeightComplexQuestion] = {11} " + _
        " ,          [WaitTimeComplexQuestion] = {12} " + _
        " WHERE " + _
        "     [idSubject] = {13} "
    ''' <summary>
    ''' Returns only rows still in use, so the OutOfUse value read back from this query is FALSE or
    ''' null.
    ''' </summary>
    Private wpSelectQry As String = _
        " SELECT " + _
        "    [idSubject] " + _
        " ,          [SubjectName] " + _
        " ,          [ProportionBasicQuestions] " + _
        " ,          [WeightBasicQuestion] " + _
        " ,          [WaitTimeBasicQuestion] " + _
        " ,          [ProportionIntermediateQuestions] " + _
        " ,          [WeightIntermediateQuestion] " + _
        " ,          [WaitTimeIntermediateQuestion] " + _
        " ,          [ProportionAdvancedQuestions] " + _
        " ,          [WeightAdvancedQuestion] " + _
        " ,          [WaitTimeAdvancedQuestion] " + _
        " ,          [ProportionComplexQuestions] " + _
        " ,          [WeightComplexQuestion] " + _
        " ,          [WaitTimeComplexQuestion] " + _
        " ,          [OutOfUse] " + _
        " FROM " + _
        "      tblSubject " + _
        " WHERE " + _
        "     [idSubject] = {0} " + _
        " AND " + _
        "       [OutOfUse] = FALSE "
    ''' <summary>
    ''' MAX covers every row, including rows marked out of use.
    ''' </summary>
    Private wpSelectMaxRecord As String = _
        " SELECT MAX(S.[idSubject]) As [idSubject] " + _
        " FROM   tblSubject As S "
    ''' <summary>
    ''' {0} receives a whole WHERE condition. Nothing here filters on OutOfUse, so LoadBy can load a
    ''' deleted subject and set OutOfUse to True.
    ''' </summary>
    Private wpSelectBy As String = _
        " SELECT " + _
        "    [idSubject] " + _
        " ,          [SubjectName] " + _
        " ,          [ProportionBasicQuestions] " + _
        " ,          [WeightBasicQuestion] " + _
        " ,          [WaitTimeBasicQuestion] " + _
        " ,          [ProportionIntermediateQuestions] " + _
        " ,          [WeightIntermediateQuestion] " + _
        " ,          [WaitTimeIntermediateQuestion] " + _
        " ,          [ProportionAdvancedQuestions] " + _
        " ,          [WeightAdvancedQuestion] " + _
        " ,          [WaitTimeAdvancedQuestion] " + _
        " ,          [ProportionComplexQuestions] " + _
        " ,          [WeightComplexQuestion] " + _
        " ,          [WaitTimeComplexQuestion] " + _
        " ,          [OutOfUse] " + _
        " FROM " + _
        "      tblSubject " + _
        " WHERE " + _
        "     {0} "
    ''' <summary>
    ''' The subquery reaches subthemes through their theme to the subject and only picks subthemes
    ''' not yet out of use. It does not test the theme's own flag, so subthemes are caught whether
    ''' or not their theme is already out of use.
    ''' </summary>
    Private wpDeleteSubThemes As String = _
        " UPDATE " + _
        " tblSubTheme AS ST " + _
        " SET " + _
        "    ST.[OutOfUse] = TRUE " + _
        " WHERE " + _
        "  ST.[idSubTheme] IN ( " + _
        "                              SELECT       ST2.[idSubTheme] " + _
        "                              FROM     ((  tblSubTheme As ST2 " + _
        "                              INNER JOIN   tblTheme As T " + _
        "                              ON           T.[idTheme] = ST2.[idTheme] ) " + _
        "                              INNER JOIN   tblSubject As S " + _
        "                              ON           S.[idSubject] = T.[idSubject] ) " + _
        "                              WHERE        ST2.[OutOfUse] = FALSE " + _
        "                              AND          S.[idSubject] = {0} " + _
        "                             ) "
    ''' <summary>
    ''' Marks every theme of the subject that is still in use; {0} is the subject id, as in the
    ''' other two Delete templates.
    ''' </summary>
    Private wpDeleteTheme As String = _
        " UPDATE " + _
        " tblTheme AS T " + _
        " SET " + _
        "    T.[OutOfUse] = TRUE " + _
        " WHERE " + _
        "  T.[idTheme] IN ( " + _
        "                          SELECT     T2.[idTheme] " + _
        "                          FROM     ( tblTheme As T2 " + _
        "                          INNER JOIN tblSubject As S " + _
        "                          ON         S.[idSubject] = T2.[idSubject] ) " + _
        "                          WHERE      T2.[OutOfUse] = FALSE " + _
        "                          AND        S.[idSubject] = {0} " + _
        "                         ) "

    ''' <summary>
    ''' The public setter is how a caller selects the row for Load, Update and Delete.
    ''' </summary>
    Public Property Id() As UInteger
        Get
            Return wpId
        End Get
        Set(ByVal value As UInteger)
            wpId = value
        End Set
    End Property

    Public Property SubjectName() As String
        Get
            Return wpSubjectName
        End Get

        Set(ByVal value As String)
            wpSubjectName = value
        End Set
    End Property

    Public Property ProportionBasicQuestions() As Single
        Get
            Return wpProportionBasicQuestions
        End Get
        Set(ByVal value As Single)
            wpProportionBasicQuestions = value
        End Set
    End Property

    Public Property WeightBasicQuestion() As Byte
        Get
            Return wpWeightBasicQuestion
        End Get
        Set(ByVal value As Byte)
            wpWeightBasicQuestion = value
        End Set
    End Property

    Public Property WaitTimeBasicQuestion() As Integer
        Get
            Return wpWaitTimeBasicQuestion
        End Get
        Set(ByVal value As Integer)
            wpWaitTimeBasicQuestion = value
        End Set
    End Property

    Public Property ProportionIntermediateQuestions() As Single
        Get
            Return wpProportionIntermediateQuestions
        End Get
        Set(ByVal value As Single)
            wpProportionIntermediateQuestions = value
        End Set
    End Property

    Public Property WeightIntermediateQuestion() As Byte
        Get
            Return wpWeightIntermediateQuestion
        End Get
        Set(ByVal value As Byte)
            wpWeightIntermediateQuestion = value
        End Set
    End Property

    Public Property WaitTimeIntermediateQuestion() As Integer
        Get
            Return wpWaitTimeIntermediateQuestion
        End Get
        Set(ByVal value As Integer)
            wpWaitTimeIntermediateQuestion = value
        End Set
    End Property

    Public Property ProportionAdvancedQuestions() As Single
        Get
            Return wpProportionAdvancedQuestions
        End Get
        Set(ByVal value As Single)
            wpProportionAdvancedQuestions = value
        End Set
    End Property

    Public Property WeightAdvancedQuestion() As Byte
        Get
            Return wpWeightAdvancedQuestion
        End Get
        Set(ByVal value As Byte)
            wpWeightAdvancedQuestion = value
        End Set
    End Property

    Public Property WaitTimeAdvancedQuestion() As Integer
        Get
            Return wpWaitTimeAdvancedQuestion
        End Get
        Set(ByVal value As Integer)
            wpWaitTimeAdvancedQuestion = value
        End Set
    End Property

    Public Property ProportionComplexQuestions() As Single
        Get
            Return wpProportionComplexQuestions
        End Get
        Set(ByVal value As Single)
            wpProportionComplexQuestions = value
        End Set
    End Property

    Public Property WeightComplexQuestion() As Byte
        Get
            Return wpWeightComplexQuestion
        End Get
        Set(ByVal value As Byte)
            wpWeightComplexQuestion = value
        End Set
    End Property

    Public Property WaitTimeComplexQuestion() As Integer
        Get
            Return wpWaitTimeComplexQuestion
        End Get
        Set(ByVal value As Integer)
            wpWaitTimeComplexQuestion = value
        End Set
    End Property

    Public Property OutOfUse() As Boolean
        Get
            Return wpOutOfUse
        End Get
        Set(ByVal value As Boolean)
            wpOutOfUse = value
        End Set
    End Property

    ''' <summary>
    ''' Leaves the object in the same state that Dispose restores: empty name, zero proportions and
    ''' weights, and wait times of 1.
    ''' </summary>
    Public Sub New()
        wpId = 0
        wpSubjectName = ""
        wpProportionBasicQuestions = 0.0
        wpWeightBasicQuestion = 0
        wpWaitTimeBasicQuestion = 1
        wpProportionIntermediateQuestions = 0.0
        wpWeightIntermediateQuestion = 0
        wpWaitTimeIntermediateQuestion = 1
        wpProportionAdvancedQuestions = 0.0
        wpWeightAdvancedQuestion = 0
        wpWaitTimeAdvancedQuestion = 1
        wpProportionComplexQuestions = 0.0
        wpWeightComplexQuestion = 0
        wpWaitTimeComplexQuestion = 1
        wpOutOfUse = False
    End Sub

    ''' <summary>
    ''' Only resets the fields to the New defaults; it holds no resources. Load calls it on failure
    ''' so that a half-read object goes back to its defaults.
    ''' </summary>
    Public Sub Dispose()
        wpId = 0
        wpSubjectName = ""
        wpProportionBasicQuestions = 0.0
        wpWeightBasicQuestion = 0
        wpWaitTimeBasicQuestion = 1
        wpProportionIntermediateQuestions = 0.0
        wpWeightIntermediateQuestion = 0
        wpWaitTimeIntermediateQuestion = 1
        wpProportionAdvancedQuestions = 0.0
        wpWeightAdvancedQuestion = 0
        wpWaitTimeAdvancedQuestion = 1
        wpProportionComplexQuestions = 0.0
        wpWeightComplexQuestion = 0
        wpWaitTimeComplexQuestion = 1
        wpOutOfUse = False
    End Sub

    ''' <summary>
    ''' Reads the in-use row whose id equals wpId into every field except wpId.
    ''' </summary>
    Public Sub Load()
        Dim lcSQL As String = wpSelectQry
        ' The id is inserted without quotes, so it compares as a number; an id of 7 gives
        ' [idSubject] = 7.
        lcSQL = String.Format(lcSQL, wpId.ToString())

        ' The connection and command are built before the Try, so a failure while constructing
        ' them is not wrapped with the method name.
        Dim lcConn As New OleDbConnection(clsGeneral.ConnectionString)
        Dim lcComm As New OleDbCommand(lcSQL, lcConn)
        Dim lcDtr As OleDbDataReader

        Try
            lcConn.Open()
            lcComm.CommandType = CommandType.Text
            lcDtr = lcComm.ExecuteReader

            With lcDtr
                ' If no row matches, the fields keep whatever values they held before, including a
                ' name from an earlier load. If several rows matched, the last one read would win.
                While .Read
                    ' IIf evaluates both branches and returns Object, which is converted to the
                    ' field's type on assignment. A null WaitTimeBasicQuestion column therefore
                    ' becomes 1, and a null proportion becomes 0.
                    wpSubjectName = IIf(IsDBNull(.Item("SubjectName")), "", .Item("SubjectName"))
                    wpProportionBasicQuestions = IIf(IsDBNull(.Item("ProportionBasicQuestions")), 0, .Item("ProportionBasicQuestions"))
                    wpWeightBasicQuestion = IIf(IsDBNull(.Item("WeightBasicQuestion")), 0, .Item("WeightBasicQuestion"))
                    wpWaitTimeBasicQuestion = IIf(IsDBNull(.Item("WaitTimeBasicQuestion")), 1, .Item("WaitTimeBasicQuestion"))
                    wpProportionIntermediateQuestions = IIf(IsDBNull(.Item("ProportionIntermediateQuestions")), 0, .Item("ProportionIntermediateQuestions"))
                    wpWeightIntermediateQuestion = IIf(IsDBNull(.Item("WeightIntermediateQuestion")), 0, .Item("WeightIntermediateQuestion"))
                    wpWaitTimeIntermediateQuestion = IIf(IsDBNull(.Item("WaitTimeIntermediateQuestion")), 1, .Item("WaitTimeIntermediateQuestion"))
                    wpProportionAdvancedQuestions = IIf(IsDBNull(.Item("ProportionAdvancedQuestions")), 0, .Item("ProportionAdvancedQuestions"))
                    wpWeightAdvancedQuestion = IIf(IsDBNull(.Item("WeightAdvancedQuestion")), 0, .Item("WeightAdvancedQuestion"))
                    wpWaitTimeAdvancedQuestion = IIf(IsDBNull(.Item("WaitTimeAdvancedQuestion")), 1, .Item("WaitTimeAdvancedQuestion"))
                    wpProportionComplexQuestions = IIf(IsDBNull(.Item("ProportionComplexQuestions")), 0, .Item("ProportionComplexQuestions"))
                    wpWeightComplexQuestion = IIf(IsDBNull(.Item("WeightComplexQuestion")), 0, .Item("WeightComplexQuestion"))
                    wpWaitTimeComplexQuestion = IIf(IsDBNull(.Item("WaitTimeComplexQuestion")), 1, .Item("WaitTimeComplexQuestion"))
                    wpOutOfUse = IIf(IsDBNull(.Item("OutOfUse")), False, .Item("OutOfUse"))
                End While
                .Close()
            End With
            ' The reader is closed before the connection, because a connection with an open reader
            ' cannot run anything else.
            lcConn.Close()
            lcConn.Dispose()
            lcConn = Nothing
        Catch ex As Exception
            ' Resets the fields, releases the command and connection, then rethrows with the type
            ' name and ".Load:" prefixed and the original exception kept as the inner exception.
            Dispose()
            lcDtr = Nothing
            lcComm.Dispose()
            If lcConn.State = ConnectionState.Open Then lcConn.Close()
            lcConn.Dispose()
            lcConn = Nothing
            Throw New Exception(Me.GetType.ToString & ".Load: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Like Load, but it matches on the name, does not filter out deleted rows, and also replaces
    ''' wpId with the found row's id.
    ''' </summary>
    Public Sub LoadBy(ByVal prmSubjectName As String)
        Dim lcConn As OleDbConnection = Nothing
        Dim lcComm As OleDbCommand = Nothing
        Dim lcDtr As OleDbDataReader = Nothing
        ' The always-true " 1 = 1 " lets each later condition be appended with a leading AND.
        Dim lcWhere As String = " 1 = 1 "
        Dim lcSQL As String = ""

        Try
            ' Doubling single quotes keeps the name a single SQL string literal; O'Neil becomes
            ' O''Neil, which still matches the stored O'Neil. A Nothing name throws here and is
            ' wrapped by the Catch.
            prmSubjectName = prmSubjectName.Replace("'", "''")
            lcWhere &= " AND SubjectName = '" & prmSubjectName & "'"
            lcSQL = wpSelectBy
            lcSQL = String.Format(lcSQL, lcWhere)

            lcConn = New OleDbConnection(clsGeneral.ConnectionString)
            lcComm = New OleDbCommand(lcSQL, lcConn)
            lcConn.Open()
            lcComm.CommandType = CommandType.Text
            lcDtr = lcComm.ExecuteReader()

            With lcDtr
                ' With duplicate names the last row read wins. With no match, every field,
                ' including wpId, is left as it was.
                While .Read()
                    wpId = IIf(IsDBNull(.Item("idSubject")), 0, .Item("idSubject"))
                    wpSubjectName = IIf(IsDBNull(.Item("SubjectName")), "", .Item("SubjectName"))
                    wpProportionBasicQuestions = IIf(IsDBNull(.Item("ProportionBasicQuestions")), 0, .Item("ProportionBasicQuestions"))
                    wpWeightBasicQuestion = IIf(IsDBNull(.Item("WeightBasicQuestion")), 0, .Item("WeightBasicQuestion"))
                    wpWaitTimeBasicQuestion = IIf(IsDBNull(.Item("WaitTimeBasicQuestion")), 1, .Item("WaitTimeBasicQuestion"))
                    wpProportionIntermediateQuestions = IIf(IsDBNull(.Item("ProportionIntermediateQuestions")), 0, .Item("ProportionIntermediateQuestions"))
                    wpWeightIntermediateQuestion = IIf(IsDBNull(.Item("WeightIntermediateQuestion")), 0, .Item("WeightIntermediateQuestion"))
                    wpWaitTimeIntermediateQuestion = IIf(IsDBNull(.Item("WaitTimeIntermediateQuestion")), 1, .Item("WaitTimeIntermediateQuestion"))
                    wpProportionAdvancedQuestions = IIf(IsDBNull(.Item("ProportionAdvancedQuestions")), 0, .Item("ProportionAdvancedQuestions"))
                    wpWeightAdvancedQuestion = IIf(IsDBNull(.Item("WeightAdvancedQuestion")), 0, .Item("WeightAdvancedQuestion"))
                    wpWaitTimeAdvancedQuestion = IIf(IsDBNull(.Item("WaitTimeAdvancedQuestion")), 1, .Item("WaitTimeAdvancedQuestion"))
                    wpProportionComplexQuestions = IIf(IsDBNull(.Item("ProportionComplexQuestions")), 0, .Item("ProportionComplexQuestions"))
                    wpWeightComplexQuestion = IIf(IsDBNull(.Item("WeightComplexQuestion")), 0, .Item("WeightComplexQuestion"))
                    wpWaitTimeComplexQuestion = IIf(IsDBNull(.Item("WaitTimeComplexQuestion")), 1, .Item("WaitTimeComplexQuestion"))
                    wpOutOfUse = IIf(IsDBNull(.Item("OutOfUse")), False, .Item("OutOfUse"))
                End While
                .Close()
            End With

            lcComm.Dispose()
            lcComm = Nothing
            If lcConn.State = ConnectionState.Open Then lcConn.Close()

            lcConn.Dispose()
            lcConn = Nothing

        Catch ex As Exception
            ' Unlike Load, a failure here does not reset the fields, so values read before the
            ' error remain.
            If lcComm IsNot Nothing Then lcComm.Dispose()
            lcComm = Nothing
            If lcConn IsNot Nothing AndAlso lcConn.State = ConnectionState.Open Then lcConn.Close()
            If lcConn IsNot Nothing Then lcConn.Dispose()
            lcConn = Nothing
            Throw New Exception(Me.GetType.ToString & ".LoadBy: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts the current fields as a new row and returns the largest idSubject in the table, read
    ''' on the same connection right after the insert; wpId itself is left unchanged.
    ''' </summary>
    Public Function Save() As UInteger
        Dim lcConn As OleDbConnection
        Dim lcComm As OleDbCommand
        Dim lcSQL As String
        Dim lcDtr As OleDbDataReader = Nothing
        Dim lcId As UInteger = 0

        lcSQL = wpInsertQry
        ' Replace doubles quotes in the name for the quoted {0}. The invariant culture keeps 0.5
        ' as 0.5, where a culture that uses a comma would write 0,5 and add an extra value to the
        ' VALUES list.
        lcSQL = String.Format(CultureInfo.InvariantCulture, lcSQL, _
        Replace(wpSubjectName, "'", "''"), _
        wpProportionBasicQuestions, _
        wpWeightBasicQuestion, _
        wpWaitTimeBasicQuestion, _
        wpProportionIntermediateQuestions, _
        wpWeightIntermediateQuestion, _
        wpWaitTimeIntermediateQuestion, _
        wpProportionAdvancedQuestions, _
        wpWeightAdvancedQuestion, _
        wpWaitTimeAdvancedQuestion, _
        wpProportionComplexQuestions, _
        wpWeightComplexQuestion, _
        wpWaitTimeComplexQuestion)

        lcConn = New OleDbConnection(clsGeneral.ConnectionString)
        lcComm = New OleDbCommand(lcSQL, lcConn)

        Try
            lcConn.Open()

            lcComm.CommandType = CommandType.Text
            ' The insert must run before the MAX query, so that the new row is included in the id
            ' that is returned.
            lcComm.ExecuteNonQuery()

            lcComm.Dispose()
            lcComm = Nothing

            lcSQL = wpSelectMaxRecord
            ' The second command reuses the connection that is already open.
            lcComm = New OleDbCommand(lcSQL, lcConn)

            lcComm.CommandType = CommandType.Text
            lcDtr = lcComm.ExecuteReader()

            With lcDtr
                While .Read
                    ' MAX yields null only on an empty table, which maps to 0.
                    lcId = IIf(IsDBNull(.Item("idSubject")), 0, .Item("idSubject"))
                End While

            End With

            lcComm.Dispose()
            lcComm = Nothing
            ' A closed connection is skipped, and lcConn is then cleared, so a caller cannot use
            ' it afterwards.
            If lcConn.State = ConnectionState.Open Then lcConn.Close()
            lcConn = Nothing
            Return lcId
        Catch ex As Exception
            ' Every failure in the Try is rethrown with ".Save:" prefixed and the original
            ' exception as the inner exception.
            lcComm.Dispose()
            lcComm = Nothing
            If lcConn.State = ConnectionState.Open Then lcConn.Close()
            lcConn = Nothing
            Throw New Exception(Me.GetType.ToString & ".Save: " & ex.Message, ex)
        End Try

    End Function

    ''' <summary>
    ''' Overwrites all thirteen data columns of the row whose id is wpId. A wpId that matches no row
    ''' updates nothing and raises no error.
    ''' </summary>
    Public Sub Update()
        Dim lcConn As OleDbConnection
        Dim lcComm As OleDbCommand
        Dim lcSQL As String

        lcSQL = wpUpdateQry
        ' The argument order must match the placeholders in wpUpdateQry, with the id last as {13}.
        lcSQL = String.Format(CultureInfo.InvariantCulture, lcSQL, _
        Replace(wpSubjectName, "'", "''"), _
        wpProportionBasicQuestions, _
        wpWeightBasicQuestion, _
        wpWaitTimeBasicQuestion, _
        wpProportionIntermediateQuestions, _
        wpWeightIntermediateQuestion, _
        wpWaitTimeIntermediateQuestion, _
        wpProportionAdvancedQuestions, _
        wpWeightAdvancedQuestion, _
        wpWaitTimeAdvancedQuestion, _
        wpProportionComplexQuestions, _
        wpWeightComplexQuestion, _
        wpWaitTimeComplexQuestion, _
        wpId.ToString)


        ' As in Load, the connection and command are created outside the Try, so only failures
        ' from Open onward get the ".Update:" prefix.
        lcConn = New OleDbConnection(clsGeneral.ConnectionString)
        lcComm = New OleDbCommand(lcSQL, lcConn)

        Try
            lcConn.Open()

            lcComm.CommandType = CommandType.Text
            ' The number of affected rows is not checked.
            lcComm.ExecuteNonQuery()

            lcComm.Dispose()
            lcConn.Close()
            lcConn.Dispose()
            lcConn = Nothing
        Catch ex As Exception
            lcComm.Dispose()
            If lcConn.State = ConnectionState.Open Then lcConn.Close()
            lcConn.Dispose()
            lcConn = Nothing
            Throw New Exception(Me.GetType.ToString & ".Update: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Marks the subject as out of use, cascading in order: its subthemes first, then its themes,
    ''' then the subject itself, all inside one transaction.
    ''' </summary>
    Public Sub Delete()
        Dim lcConn As OleDbConnection = Nothing
        Dim lcComm As OleDbCommand = Nothing
        Dim lcTran As OleDbTransaction = Nothing

        Try
            lcConn = New OleDbConnection(clsGeneral.ConnectionString)
            lcConn.Open()

            'Crea la transaccion
            lcTran = lcConn.BeginTransaction()

            ' wpId fills {0} as an unquoted number, as in Load.
            lcComm = New OleDbCommand(String.Format(wpDeleteSubThemes, wpId), lcConn)
            lcComm.CommandType = CommandType.Text
            lcComm.Transaction = lcTran
            lcComm.ExecuteNonQuery()

            lcComm.Dispose()
            ' The earlier command is disposed and replaced, so lcComm always holds the command
            ' most recently run.
            lcComm = New OleDbCommand(String.Format(wpDeleteTheme, wpId), lcConn)
            lcComm.CommandType = CommandType.Text
            lcComm.Transaction = lcTran
            lcComm.ExecuteNonQuery()

            lcComm.Dispose()
            ' The subject row is marked last, after its subthemes and themes.
            lcComm = New OleDbCommand(String.Format(wpDeleteQry, wpId), lcConn)
            lcComm.CommandType = CommandType.Text
            lcComm.Transaction = lcTran
            lcComm.ExecuteNonQuery()

            ' Commit makes all three updates visible together; nothing is written unless this line
            ' is reached.
            lcTran.Commit()
            lcComm.Dispose()
            lcConn.Close()
            lcConn.Dispose()
            lcConn = Nothing
        Catch ex As Exception
            ' Rollback undoes any of the three updates already run, so a failure leaves the
            ' subject, its themes and their subthemes unchanged.
            If lcTran IsNot Nothing Then lcTran.Rollback()
            If lcComm IsNot Nothing Then lcComm.Dispose()
            If lcConn IsNot Nothing AndAlso lcConn.State = ConnectionState.Open Then lcConn.Close()
            If lcConn IsNot Nothing Then lcConn.Dispose()
            lcConn = Nothing
            ' As in the other methods, the type name and method are prefixed to the message and
            ' the original exception is kept as the inner exception.
            Throw New Exception(Me.GetType.ToString & ".Delete: " & ex.Message, ex)
        End Try
    End Sub


End Class
