' Maps one row of tblSubtheme onto an object and moves it to and from the database through OleDb.
' The load methods copy a row, found by id or by name, into the fields. Save inserts the current
' name and theme id and returns the highest subtheme id. Update rewrites the name and theme of the
' row matching Id, and Delete only flags that row as out of use. Each call opens its own
' connection from clsGeneral.ConnectionString and closes it before returning or rethrowing.
' Numeric ids are placed in the SQL text with String.Format, while the name always travels as a
' positional ? parameter.
Imports System.Data.OleDb

Public Class clsSubtheme

    Private wpId As UInteger
    Private wpSubthemeName As String
    Private wpTheme As clsTheme

    Private wpAddSubtheme As Boolean
    ''' <summary>
    ''' Mirrors the OutOfUse column when a row is loaded. Delete sets that column to TRUE in the
    ''' database but does not change this field.
    ''' </summary>
    Private wpOutOfUse As Boolean

    Public Property Id() As UInteger
        Get
            Return (wpId)
        End Get
        Set(ByVal prmIdSubtheme As UInteger)
            wpId = prmIdSubtheme
        End Set
    End Property

    Public Property SubthemeName() As String
        Get
            Return wpSubthemeName
        End Get
        Set(ByVal prmSubthemeName As String)
            wpSubthemeName = prmSubthemeName
        End Set
    End Property

    Public Property Theme() As clsTheme
        Get
            Return wpTheme
        End Get
        Set(ByVal prmTheme As clsTheme)
            wpTheme = prmTheme
        End Set
    End Property

    Public Property AddSubtheme() As Boolean
        Get
            Return wpAddSubtheme
        End Get
        Set(ByVal prmAddSubtheme As Boolean)
            wpAddSubtheme = prmAddSubtheme
        End Set
    End Property

    Public Property OutOfUse() As Boolean
        Get
            Return wpOutOfUse
        End Get
        Set(ByVal prmOutOfUse As Boolean)
            wpOutOfUse = prmOutOfUse
        End Set
    End Property

    ''' <summary>
    ''' An empty clsTheme is created here so that the loaders can assign wpTheme.Id, and Save and
    ''' Update can read it, without first checking for Nothing.
    ''' </summary>
    Public Sub New()
        wpId = 0
        wpTheme = New clsTheme()
        wpSubthemeName = ""
        wpAddSubtheme = False
        wpOutOfUse = False
    End Sub

    ''' <summary>
    ''' Resets the fields to the same defaults as New instead of releasing anything. Load calls it
    ''' when it fails, so a failed Load leaves a blank object with a fresh theme.
    ''' </summary>
    Public Sub Dispose()
        wpId = 0
        wpTheme = New clsTheme()
        wpSubthemeName = ""
        wpAddSubtheme = False
        wpOutOfUse = False
    End Sub

    ''' <summary>
    ''' {0} receives the theme id as text, and ? is the only OleDb parameter, bound to the name that
    ''' Save adds. For theme id 3 the values part reads "VALUES (3,?)".
    ''' </summary>
    Private wpInsertQry As String = " INSERT INTO tblSubtheme " & _
    " ([idTheme], [SubthemeName]) " & _
    " VALUES ({0},?) "

    ''' <summary>
    ''' This is a soft delete: the row stays and its OutOfUse column becomes TRUE, so the loaders
    ''' still find it and report OutOfUse = True.
    ''' </summary>
    Private wpDeleteQry As String = " UPDATE tblSubtheme " & _
    " SET " & _
    "   OutOfUse = TRUE " & _
    " WHERE " & _
    " [idSubtheme] = {0}"

    ''' <summary>
    ''' There are two format slots: {0} is the theme id and {1} is the subtheme id. The name is the
    ''' single ? parameter.
    ''' </summary>
    Private wpUpdateQry As String = " UPDATE tblSubtheme " & _
    " SET " & _
    "   [idTheme] = {0}, " & _
    "       [SubthemeName] = ? " & _
    " WHERE " & _
    " [idSubtheme] = {1} "

    Private wpSelectQry As String = " SELECT [idSubtheme] " & _
    " , " & _
    "     [idTheme] " & _
    " , " & _
    "     [SubthemeName] " & _
    " , " & _
    "     [OutOfUse] " & _
    " FROM  " & _
    " tblSubtheme " & _
    " WHERE " & _
    " [idSubtheme] = {0} "

    ''' <summary>
    ''' {0} receives a whole condition built by LoadBy. That condition starts with " 1 = 1 " so that
    ''' each clause can be appended with AND.
    ''' </summary>
    Private wpSelectBy As String = " SELECT [idSubtheme] " & _
    " , " & _
    "     [idTheme] " & _
    " , " & _
    "     [SubthemeName] " & _
    " , " & _
    "     [OutOfUse] " & _
    " FROM  " & _
    " tblSubtheme " & _
    " WHERE  {0} "

    ''' <summary>
    ''' Gives the largest id in the table. Save runs it right after its insert, on the same
    ''' connection, and reports the result as the new row's id.
    ''' </summary>
    Private wpSelectMax As String = " SELECT MAX(ST.[idSubTheme]) As [idSubTheme] " & _
        " FROM   tblSubTheme As ST "

#Region "Load"

    ''' <summary>
    ''' Looks up the row by the current Id, so the caller must set Id first; for Id 7 the query ends
    ''' "WHERE [idSubtheme] = 7". If no row matches, the fields keep their previous values.
    ''' </summary>
    Public Sub Load()
        Dim myCmd As OleDbCommand
        Dim myCnn As OleDb.OleDbConnection

        Dim myRd As OleDbDataReader
        Dim RdObj As OleDbDataReader
        Dim qry As String

        qry = wpSelectQry
        qry = String.Format(qry, wpId.ToString)

        myCnn = New OleDb.OleDbConnection(clsGeneral.ConnectionString)
        myCmd = New OleDb.OleDbCommand(qry, myCnn)
        Try
            myCnn.Open()
            myCmd.CommandType = CommandType.Text
            myRd = myCmd.ExecuteReader
            RdObj = myRd
            Do While RdObj.Read = True

                ' IIf evaluates both branches, which works here because reading Item does not fail
                ' on DBNull. The Object result is converted implicitly to the field's type, and
                ' null columns become 0, "" or False.
                wpId = IIf(IsDBNull(RdObj.Item("idSubtheme")), 0, RdObj.Item("idSubtheme"))
                ' Only the theme's Id is filled in; the other members of the clsTheme object keep
                ' whatever values they held.
                wpTheme.Id = IIf(IsDBNull(RdObj.Item("idTheme")), 0, RdObj.Item("idTheme"))
                wpSubthemeName = IIf(IsDBNull(RdObj.Item("SubthemeName")), "", RdObj.Item("SubthemeName"))
                wpOutOfUse = IIf(IsDBNull(RdObj.Item("OutOfUse")), False, RdObj.Item("OutOfUse"))

            Loop

            RdObj.Close()
            RdObj = Nothing
            myCnn.Close()
            myCnn.Dispose()
            myCnn = Nothing

        Catch ex As Exception
            ' Clears every field through Dispose, then wraps the error with the class and method
            ' name. The original exception stays available as InnerException.
            Dispose()
            myRd = Nothing
            myCmd.Dispose()
            If myCnn.State = ConnectionState.Open Then myCnn.Close()
            myCnn.Dispose()
            myCnn = Nothing
            Throw New Exception(Me.GetType.ToString & ".Load: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Matches by name in any theme. If several rows match, the loop leaves the last row read in
    ''' the fields.
    ''' </summary>
    Public Sub LoadBy(ByVal prmSubThemeName As String)
        Dim myCmd As OleDbCommand = Nothing
        Dim myCnn As OleDbConnection = Nothing
        Dim myRd As OleDbDataReader = Nothing

        Dim qryCond As String = " 1 = 1 "
        Dim qry As String = ""

        Try
            ' After this step the condition reads " 1 = 1  AND SubthemeName = ?".
            qryCond = qryCond & " AND SubthemeName = ?"

            qry = wpSelectBy
            qry = String.Format(qry, qryCond)

            myCnn = New OleDbConnection(clsGeneral.ConnectionString)
            myCmd = New OleDbCommand(qry, myCnn)
            myCmd.CommandType = CommandType.Text
            ' OleDb binds ? placeholders in the order parameters are added, not by the
            ' "@SubthemeName" name, so this must remain the first parameter added.
            myCmd.Parameters.AddWithValue("@SubthemeName", prmSubThemeName)
            myCnn.Open()
            myRd = myCmd.ExecuteReader()
            With myRd
                Do While .Read
                    wpId = IIf(IsDBNull(.Item("idSubtheme")), 0, .Item("idSubtheme"))
                    wpTheme.Id = IIf(IsDBNull(.Item("idTheme")), 0, .Item("idTheme"))
                    wpSubthemeName = IIf(IsDBNull(.Item("SubthemeName")), "", .Item("SubthemeName"))
                    wpOutOfUse = IIf(IsDBNull(.Item("OutOfUse")), False, .Item("OutOfUse"))
                Loop
            End With

            myRd.Close()
            myRd = Nothing
            myCmd.Dispose()
            myCmd = Nothing
            If myCnn.State = ConnectionState.Open Then myCnn.Close()
            myCnn.Dispose()
            myCnn = Nothing

        Catch ex As Exception
            ' Each object is checked for Nothing because the failure may come before it was
            ' created. Unlike Load, the fields are not reset here, so values from a partial read
            ' can remain.
            If myRd IsNot Nothing Then myRd.Close()
            myRd = Nothing
            If myCmd IsNot Nothing Then myCmd.Dispose()
            myCmd = Nothing
            If myCnn IsNot Nothing AndAlso myCnn.State = ConnectionState.Open Then myCnn.Close()
            If myCnn IsNot Nothing Then myCnn.Dispose()
            myCnn = Nothing
            Throw New Exception(Me.GetType.ToString & ".LoadBy: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Limits the match to one theme. The theme id is appended as literal text, so prmIdTheme 4
    ''' adds "AND idTheme = 4", while the name stays a parameter.
    ''' </summary>
    Public Sub LoadBy(ByVal prmSubThemeName As String, ByVal prmIdTheme As UInteger)
        Dim myCmd As OleDbCommand = Nothing
        Dim myCnn As OleDbConnection = Nothing
        Dim myRd As OleDbDataReader = Nothing

        Dim qryCond As String = " 1 = 1 "
        Dim qry As String = ""

        Try
            ' The single ? in this condition still lines up with the one parameter added below.
            qryCond = qryCond & _
                " AND SubthemeName = ?" & _
                " AND idTheme = " & prmIdTheme

            qry = wpSelectBy
            qry = String.Format(qry, qryCond)

            myCnn = New OleDbConnection(clsGeneral.ConnectionString)
            myCmd = New OleDbCommand(qry, myCnn)
            myCmd.CommandType = CommandType.Text
            myCmd.Parameters.AddWithValue("@SubthemeName", prmSubThemeName)
            myCnn.Open()
            myRd = myCmd.ExecuteReader()
            With myRd
                Do While .Read
                    wpId = IIf(IsDBNull(.Item("idSubtheme")), 0, .Item("idSubtheme"))
                    wpTheme.Id = IIf(IsDBNull(.Item("idTheme")), 0, .Item("idTheme"))
                    wpSubthemeName = IIf(IsDBNull(.Item("SubthemeName")), "", .Item("SubthemeName"))
                    wpOutOfUse = IIf(IsDBNull(.Item("OutOfUse")), False, .Item("OutOfUse"))
                Loop
            End With

            myRd.Close()
            myRd = Nothing
            myCmd.Dispose()
            myCmd = Nothing
            If myCnn.State = ConnectionState.Open Then myCnn.Close()
            myCnn.Dispose()
            myCnn = Nothing

        Catch ex As Exception
            If myRd IsNot Nothing Then myRd.Close()
            myRd = Nothing
            If myCmd IsNot Nothing Then myCmd.Dispose()
            myCmd = Nothing
            If myCnn IsNot Nothing AndAlso myCnn.State = ConnectionState.Open Then myCnn.Close()
            If myCnn IsNot Nothing Then myCnn.Dispose()
            myCnn = Nothing
            Throw New Exception(Me.GetType.ToString & ".LoadBy: " & ex.Message, ex)
        End Try
    End Sub

#End Region

#Region "Save"

    ''' <summary>
    ''' Inserts a new row from the current name and theme id, then returns the MAX id, or 0 if that
    ''' select yields no row. wpId is not updated, so the caller must assign the returned value to
    ''' Id before calling Update or Delete on this object.
    ''' </summary>
    Public Function Save() As UInteger
        Dim IdSubtheme As UInteger = 0
        Dim myCmd As OleDbCommand
        Dim myCnn As OleDb.OleDbConnection
        Dim qry As String
        Dim myReader As OleDbDataReader = Nothing

        qry = wpInsertQry
        qry = String.Format(qry, wpTheme.Id.ToString)

        myCnn = New OleDb.OleDbConnection(clsGeneral.ConnectionString)
        myCmd = New OleDb.OleDbCommand(qry, myCnn)
        myCmd.Parameters.AddWithValue("@SubthemeName", wpSubthemeName)
        Try
            myCnn.Open()
            myCmd.CommandType = CommandType.Text
            myCmd.ExecuteNonQuery()
            ' The insert command is disposed here, before the MAX query is built on the same open
            ' connection.
            myCmd.Dispose()
            myCmd = Nothing

            qry = wpSelectMax
            myCmd = New OleDb.OleDbCommand(qry, myCnn)
            myCmd.CommandType = CommandType.Text
            myReader = myCmd.ExecuteReader()
            With myReader
                Do While .Read
                    ' The alias in wpSelectMax exposes the maximum under the name idSubTheme, and
                    ' the value is converted implicitly to UInteger.
                    IdSubtheme = .Item("idSubTheme")
                Loop
            End With

            myReader.Close()
            myReader = Nothing
            myCmd.Dispose()
            myCmd = Nothing
            If myCnn.State = ConnectionState.Open Then myCnn.Close()
            myCnn.Dispose()
            myCnn = Nothing
            Return IdSubtheme

        Catch ex As Exception
            If myReader IsNot Nothing Then myReader.Close()
            myReader = Nothing
            myCmd.Dispose()
            myCmd = Nothing
            If myCnn.State = ConnectionState.Open Then myCnn.Close()
            myCnn.Dispose()
            myCnn = Nothing

            Throw New Exception(Me.GetType.ToString & ".Save: " & ex.Message, ex)
        End Try
    End Function

#End Region

#Region "Update"

    ''' <summary>
    ''' Writes the name and theme id to the row whose id equals Id. If Id is still 0, the WHERE
    ''' clause matches only a row whose id is 0.
    ''' </summary>
    Public Sub Update()
        Dim myCmd As OleDbCommand
        Dim myCnn As OleDb.OleDbConnection
        Dim qry As String

        qry = wpUpdateQry
        qry = String.Format(qry, wpTheme.Id.ToString, wpId.ToString)

        myCnn = New OleDb.OleDbConnection(clsGeneral.ConnectionString)
        myCmd = New OleDb.OleDbCommand(qry, myCnn)
        ' Only the name is a parameter; both ids were already formatted into qry.
        myCmd.Parameters.AddWithValue("@SubthemeName", wpSubthemeName)
        Try
            myCnn.Open()
            myCmd.CommandType = CommandType.Text
            myCmd.ExecuteNonQuery()

            myCmd.Dispose()
            myCnn.Close()
            myCnn.Dispose()
            myCnn = Nothing
        Catch ex As Exception
            myCmd.Dispose()
            If myCnn.State = ConnectionState.Open Then myCnn.Close()
            myCnn.Dispose()
            myCnn = Nothing
            Throw New Exception(Me.GetType.ToString & ".Update: " & ex.Message, ex)
        End Try
    End Sub

#End Region

#Region "Delete"

    ''' <summary>
    ''' Uses only Id to choose the row; the object's own fields, including OutOfUse, stay unchanged
    ''' after the call.
    ''' </summary>
    Public Sub Delete()
        Dim myCmd As OleDbCommand
        Dim myCnn As OleDb.OleDbConnection
        Dim qry As String

        qry = wpDeleteQry
        qry = String.Format(qry, wpId.ToString)

        myCnn = New OleDb.OleDbConnection(clsGeneral.ConnectionString)
        myCmd = New OleDb.OleDbCommand(qry, myCnn)
        Try
            myCnn.Open()
            myCmd.CommandType = CommandType.Text
            myCmd.ExecuteNonQuery()

            myCmd.Dispose()
            myCnn.Close()
            myCnn.Dispose()
            myCnn = Nothing
        Catch ex As Exception
            myCmd.Dispose()
            If myCnn.State = ConnectionState.Open Then myCnn.Close()
            myCnn.Dispose()
            myCnn = Nothing
            Throw New Exception(Me.GetType.ToString & ".Delete: " & ex.Message, ex)
        End Try
    End Sub

#End Region

End Class
