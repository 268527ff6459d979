' Holds one student record in memory and moves it to and from the tblStudent table over OleDb. A
' caller sets Id and calls Load or Load2 to fill the other fields, or sets the fields and calls
' Save, Update or Delete. Every database method opens its own connection from
' clsGeneral.ConnectionString, runs one SQL text built from a private template, and closes the
' connection before returning. Numeric values are written straight into the SQL text with
' String.Format. Text values go in as positional OleDb parameters. A failure is rethrown wrapped
' in an Exception whose message starts with the type name and the method label.
Imports System.Data.OleDb

Public Class clsStudent

#Region "properties"

    ''' <summary>
    ''' Record key; Load, Load2, Update and Delete use it in their WHERE clause, while Save never
    ''' writes it, so a freshly inserted row's key is not copied back here.
    ''' </summary>
    Private wpId As UInteger
    Public Property Id As UInteger
        Get
            Return wpId
        End Get
        Set(value As UInteger)
            wpId = value
        End Set
    End Property
    Private wpName As String
    Public Property Name As String
        Get
            Return wpName
        End Get
        Set(value As String)
            wpName = value
        End Set
    End Property
    Private wpFatherSurname As String
    Public Property FatherSurname As String
        Get
            Return wpFatherSurname
        End Get
        Set(value As String)
            wpFatherSurname = value
        End Set
    End Property
    Private wpMotherSurname As String
    Public Property MotherSurname As String
        Get
            Return wpMotherSurname
        End Get
        Set(value As String)
            wpMotherSurname = value
        End Set
    End Property
    Private wpAlumnControlNumber As Long
    Public Property AlumnControlNumber As Long
        Get
            Return wpAlumnControlNumber
        End Get
        Set(value As Long)
            wpAlumnControlNumber = value
        End Set
    End Property
    ''' <summary>
    ''' New and Dispose default this to 1, but a loaded row with a NULL Gender sets it to 0.
    ''' </summary>
    Private wpGender As Byte
    Public Property Gender As Byte
        Get
            Return wpGender
        End Get
        Set(value As Byte)
            wpGender = value
        End Set
    End Property
    Private wpEmail As String
    Public Property Email As String
        Get
            Return wpEmail
        End Get
        Set(value As String)
            wpEmail = value
        End Set
    End Property
    Private wpTelephone As String
    Public Property Telephone As String
        Get
            Return wpTelephone
        End Get
        Set(value As String)
            wpTelephone = value
        End Set
    End Property
    Private wpCellphone As String
    Public Property Cellphone As String
        Get
            Return wpCellphone
        End Get
        Set(value As String)
            wpCellphone = value
        End Set
    End Property

    ''' <summary>
    ''' Set only by Load or Load2; Save and Update never write this column, and Delete sets it in
    ''' the table without changing this field.
    ''' </summary>
    Private wpOutOfUse As Boolean
    Public Property OutOfUse As Boolean
        Get
            Return wpOutOfUse
        End Get
        Set(value As Boolean)
            wpOutOfUse = value
        End Set
    End Property


#End Region

    'Constructor
    Sub New()
        ' These defaults are the same values Dispose restores, so the two blocks must be kept in
        ' step when a field is added.
        Me.wpId = 0
        Me.wpName = ""
        Me.wpFatherSurname = ""
        Me.wpMotherSurname = ""
        Me.wpAlumnControlNumber = 0
        Me.wpGender = 1
        Me.wpEmail = ""
        Me.wpTelephone = ""
        Me.wpCellphone = ""
        Me.wpOutOfUse = False

    End Sub

    ''' <summary>
    ''' Resets every field to the constructor defaults, including Id, and releases no resources;
    ''' Load's error path calls it, so a failed Load leaves the object blank.
    ''' </summary>
    Public Sub Dispose()
        Me.wpId = 0
        Me.wpName = ""
        Me.wpFatherSurname = ""
        Me.wpMotherSurname = ""
        Me.wpAlumnControlNumber = 0
        Me.wpGender = 1
        Me.wpEmail = ""
        Me.wpTelephone = ""
        Me.wpCellphone = ""
        Me.wpOutOfUse = False

    End Sub


#Region "Load"

    'Carga 
    Sub Load()
        Dim wSqlstr As String
        With Me
            ' The Id becomes a literal in the WHERE clause, e.g. Id 7 gives "[idStudent] = 7 AND
            ' [OutOfUse] = FALSE", so a row marked out of use is not found here.
            wSqlstr = wpSelectQry
            wSqlstr = String.Format(wSqlstr, .wpId.ToString)
        End With
        Dim wConn As New OleDbConnection(clsGeneral.ConnectionString)
        Dim wCmd As New OleDbCommand(wSqlstr, wConn)
        Dim wDr As OleDbDataReader
        Try
            wConn.Open()
            wCmd.CommandType = CommandType.Text
            wDr = wCmd.ExecuteReader
            With wDr
                ' Each row read overwrites the fields, so with several rows the last one wins;
                ' with no row the fields keep whatever they held before, and Id itself is never
                ' read back.
                Do While .Read
                    ' Each NULL column maps to a neutral value ("", 0 or False); IIf evaluates
                    ' both branches, which is harmless here because reading a DBNull item does not
                    ' throw.
                    wpName = IIf(IsDBNull(.Item("Name")), "", .Item("Name"))
                    wpFatherSurname = IIf(IsDBNull(.Item("FatherSurname")), "", .Item("FatherSurname"))
                    wpMotherSurname = IIf(IsDBNull(.Item("MotherSurname")), "", .Item("MotherSurname"))
                    wpAlumnControlNumber = IIf(IsDBNull(.Item("AlumnControlNumber")), 0, .Item("AlumnControlNumber"))
                    wpGender = IIf(IsDBNull(.Item("Gender")), 0, .Item("Gender"))
                    wpEmail = IIf(IsDBNull(.Item("Email")), "", .Item("Email"))
                    wpTelephone = IIf(IsDBNull(.Item("Telephone")), "", .Item("Telephone"))
                    wpCellphone = IIf(IsDBNull(.Item("Cellphone")), "", .Item("Cellphone"))
                    wpOutOfUse = IIf(IsDBNull(.Item("OutOfUse")), False, .Item("OutOfUse"))
                Loop
                .Close()

            End With
            wConn.Close()
            wConn.Dispose()
            wConn = Nothing

        Catch ex As Exception

            ' The field reset runs before the connection cleanup, so the caller sees default
            ' values in this object when the exception arrives.
            Dispose()
            wDr = Nothing
            wCmd.Dispose()
            If wConn.State = ConnectionState.Open Then wConn.Close()
            wConn.Dispose()
            wConn = Nothing

            ' The original exception is kept as InnerException, so the database error's details
            ' survive the rethrow.
            Throw New Exception(Me.GetType().ToString & ".Load: " & ex.Message, ex)

        End Try

    End Sub

    ''' <summary>
    ''' Same as Load except that its query has no OutOfUse filter, so it also loads rows that Delete
    ''' has marked out of use.
    ''' </summary>
    Sub Load2()
        Dim wSqlstr As String
        With Me
            wSqlstr = wpSelectQry2
            wSqlstr = String.Format(wSqlstr, .wpId.ToString)
        End With
        Dim wConn As New OleDbConnection(clsGeneral.ConnectionString)
        Dim wCmd As New OleDbCommand(wSqlstr, wConn)
        Dim wDr As OleDbDataReader
        Try
            wConn.Open()
            wCmd.CommandType = CommandType.Text
            wDr = wCmd.ExecuteReader
            With wDr
                Do While .Read
                    wpName = IIf(IsDBNull(.Item("Name")), "", .Item("Name"))
                    wpFatherSurname = IIf(IsDBNull(.Item("FatherSurname")), "", .Item("FatherSurname"))
                    wpMotherSurname = IIf(IsDBNull(.Item("MotherSurname")), "", .Item("MotherSurname"))
                    wpAlumnControlNumber = IIf(IsDBNull(.Item("AlumnControlNumber")), 0, .Item("AlumnControlNumber"))
                    wpGender = IIf(IsDBNull(.Item("Gender")), 0, .Item("Gender"))
                    wpEmail = IIf(IsDBNull(.Item("Email")), "", .Item("Email"))
                    wpTelephone = IIf(IsDBNull(.Item("Telephone")), "", .Item("Telephone"))
                    wpCellphone = IIf(IsDBNull(.Item("Cellphone")), "", .Item("Cellphone"))

                    wpOutOfUse = IIf(IsDBNull(.Item("OutOfUse")), False, .Item("OutOfUse"))
                Loop
                .Close()

            End With
            wConn.Close()
            wConn.Dispose()
            wConn = Nothing

        Catch ex As Exception

            Dispose()
            wDr = Nothing
            wCmd.Dispose()
            If wConn.State = ConnectionState.Open Then wConn.Close()
            wConn.Dispose()
            wConn = Nothing

            ' Failures here carry the same ".Load:" label as Load, so the message alone does not
            ' show which of the two ran.
            Throw New Exception(Me.GetType().ToString & ".Load: " & ex.Message, ex)

        End Try

    End Sub

#End Region

#Region "Save"

    'Guardar
    Sub Save()
        Dim wSqlStr As String
        With Me
            ' AlumnControlNumber and Gender fill {0} and {1} as literals, e.g. 1234 and 2 give
            ' "VALUES (?,?,?,1234,2,?,?,?)"; the remaining question marks are bound from the
            ' parameters below.
            wSqlStr = wpInsertQry
            wSqlStr = String.Format(wSqlStr, .wpAlumnControlNumber.ToString, .wpGender.ToString)
        End With

        Dim wConn As New OleDbConnection(clsGeneral.ConnectionString)
        Dim wCmd As New OleDbCommand(wSqlStr, wConn)
        ' OleDb binds "?" markers by position, not by name, so these Adds must stay in the column
        ' order of the INSERT: Name, FatherSurname, MotherSurname, then Email, Telephone,
        ' Cellphone.
        With wCmd.Parameters
            .Add("@Name", OleDbType.VarWChar).Value = If(wpName, "")
            .Add("@FatherSurname", OleDbType.VarWChar).Value = If(wpFatherSurname, "")
            ' Unlike the other text fields, a blank or all-space MotherSurname is stored as NULL
            ' instead of an empty string; Trim of Nothing yields "", so Nothing also becomes NULL.
            .Add("@MotherSurname", OleDbType.VarWChar).Value = IIf(Trim(wpMotherSurname) = "", DBNull.Value, wpMotherSurname)
            .Add("@Email", OleDbType.VarWChar).Value = If(wpEmail, "")
            .Add("@Telephone", OleDbType.VarWChar).Value = If(wpTelephone, "")
            .Add("@Cellphone", OleDbType.VarWChar).Value = If(wpCellphone, "")
        End With
        Try
            wConn.Open()
            wCmd.CommandType = CommandType.Text
            ' The number of affected rows is discarded, so Save gives no sign of how many rows
            ' were written.
            wCmd.ExecuteNonQuery()
            wCmd.Dispose()
            wConn.Close()
            wConn.Dispose()
            wConn = Nothing

        Catch ex As Exception
            wCmd.Dispose()
            If wConn.State = ConnectionState.Open Then wConn.Close()
            wConn.Dispose()
            wConn = Nothing
            Throw New Exception(Me.GetType().ToString & ".Save: " & ex.Message, ex)
        End Try

    End Sub

#End Region

#Region "Update"

    'Actualizar
    Sub Update()
        Dim wSqlStr As String
        With Me
            ' {2} takes the Id, e.g. AlumnControlNumber 1234, Gender 2 and Id 7 give
            ' "[AlumnControlNumber] = 1234 , [Gender] = 2 ... WHERE [idStudent] = 7"; an Id
            ' matching no row updates nothing and raises no error.
            wSqlStr = wpUpdateQry
            wSqlStr = String.Format(wSqlStr, .wpAlumnControlNumber.ToString, .wpGender.ToString, _
                           .wpId.ToString)
        End With

        Dim wConn As New OleDbConnection(clsGeneral.ConnectionString)
        Dim wCmd As New OleDbCommand(wSqlStr, wConn)
        ' The order must match the SET list's question marks for the same positional-binding
        ' reason as in Save.
        With wCmd.Parameters
            .Add("@Name", OleDbType.VarWChar).Value = If(wpName, "")
            .Add("@FatherSurname", OleDbType.VarWChar).Value = If(wpFatherSurname, "")
            .Add("@MotherSurname", OleDbType.VarWChar).Value = IIf(Trim(wpMotherSurname) = "", DBNull.Value, wpMotherSurname)
            .Add("@Email", OleDbType.VarWChar).Value = If(wpEmail, "")
            .Add("@Telephone", OleDbType.VarWChar).Value = If(wpTelephone, "")
            .Add("@Cellphone", OleDbType.VarWChar).Value = If(wpCellphone, "")
        End With
        Try
            wConn.Open()
            wCmd.CommandType = CommandType.Text
            wCmd.ExecuteNonQuery()
            wCmd.Dispose()
            wConn.Close()
            wConn.Dispose()
            wConn = Nothing

        Catch ex As Exception
            wCmd.Dispose()
            If wConn.State = ConnectionState.Open Then wConn.Close()
            wConn.Dispose()
            wConn = Nothing
            Throw New Exception(Me.GetType().ToString & ".Update: " & ex.Message, ex)
        End Try

    End Sub

#End Region


#Region "Delete"

    'Eliminar
    Sub Delete()
        Dim wSqlStr As String
        With Me
            ' Despite its name this runs wpDeleteQry, an UPDATE that marks the row out of use, so
            ' the row stays in the table and remains visible to Load2.
            wSqlStr = wpDeleteQry
            wSqlStr = String.Format(wSqlStr, .wpId.ToString)
        End With

        Dim wConn As New OleDbConnection(clsGeneral.ConnectionString)
        Dim wCmd As New OleDbCommand(wSqlStr, wConn)
        Try
            wConn.Open()
            wCmd.CommandType = CommandType.Text
            wCmd.ExecuteNonQuery()
            wCmd.Dispose()
            wConn.Close()
            wConn.Dispose()
            wConn = Nothing

        Catch ex As Exception
            wCmd.Dispose()
            If wConn.State = ConnectionState.Open Then wConn.Close()
            wConn.Dispose()
            wConn = Nothing
            Throw New Exception(Me.GetType().ToString & ".Delete: " & ex.Message, ex)
        End Try
    End Sub

#End Region

#Region "QUERY_(SQL_Sentences)"

    'Variables privadas de estructuras SQL para Tabla 
    Private wpInsertQry As String = _
    " INSERT INTO tblStudent   (" _
    & "[Name] ," _
    & "                          [FatherSurname] ," _
    & "                          [MotherSurname] ," _
    & "                          [AlumnControlNumber] ," _
    & "                          [Gender] ," _
    & "                          [Email] ," _
    & "                          [Telephone] ," _
    & "                          [Cellphone]" _
    & ") VALUES " _
    & "           (?,?,?,{0},{1},?,?,?) "

    ''' <summary>
    ''' This soft delete only flips OutOfUse to TRUE; Load excludes such rows through its OutOfUse =
    ''' FALSE condition.
    ''' </summary>
    Private wpDeleteQry As String = _
    " UPDATE    tblStudent  SET " _
    & "      [OutOfUse] = TRUE " _
    & " WHERE     [idStudent] = {0}"

    Private wpUpdateQry As String = _
    " UPDATE    tblStudent  SET " _
    & "      [Name] = ? ," _
    & "          [FatherSurname] = ? ," _
    & "          [MotherSurname] = ? ," _
    & "          [AlumnControlNumber] = {0} ," _
    & "          [Gender] = {1} ," _
    & "          [Email] = ? ," _
    & "          [Telephone] = ? ," _
    & "          [Cellphone] = ? " _
    & " WHERE     [idStudent] = {2} "

    ''' <summary>
    ''' The selected column names must match the names read by Load's reader; idStudent is selected
    ''' but never read back.
    ''' </summary>
    Private wpSelectQry As String = _
    " SELECT    [idStudent] ," _
    & "          [Name] ," _
    & "          [FatherSurname] ," _
    & "          [MotherSurname] ," _
    & "          [AlumnControlNumber] ," _
    & "          [Gender] ," _
    & "          [Email] ," _
    & "          [Telephone] ," _
    & "          [Cellphone] ," _
    & "          [OutOfUse] " _
    & " FROM      tblStudent " _
    & " WHERE     [idStudent] = {0} " _
    & " AND       [OutOfUse] = FALSE "

    ''' <summary>
    ''' This query has no OutOfUse condition, which is the only difference from wpSelectQry.
    ''' </summary>
    Private wpSelectQry2 As String = _
  " SELECT    [idStudent]  ," _
  & "         [Name]  ," _
  & "         [FatherSurname]  ," _
  & "         [MotherSurname]  ," _
  & "         [AlumnControlNumber]  ," _
  & "         [Gender]  ," _
  & "         [Email]  ," _
  & "         [Telephone]  ," _
  & "         [Cellphone]  ," _
  & "         [OutOfUse] " _
  & " FROM      tblStudent " _
  & " WHERE     [idStudent] = {0} "


#End Region


End Class
