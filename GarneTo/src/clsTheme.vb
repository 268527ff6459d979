' Maps one row of tblTheme to this object and back through OleDb, building every SQL statement by
' filling String.Format placeholders in templates that the constructor sets up. Load and the two
' LoadBy overloads read matching rows into the private fields. Save inserts a row and returns the
' highest id, Update writes every column back by id, and Delete marks the theme and its active
' sub-themes as out of use inside one transaction. Each of these methods opens its own connection
' from clsGeneral.ConnectionString and rethrows any failure as a new exception prefixed with the
' type and method name. No method removes rows; removal only sets OutOfUse to TRUE.
Imports System.Data.OleDb
Public Class clsTheme
  Dim wpId As UInt32
  Dim wpThemeName As String
  Dim wpSubject As clsSubject

  ''' <summary>
  ''' Flag held only in memory; no query reads or writes it, and Dispose resets it to False.
  ''' </summary>
  Dim wpAddTheme As Boolean
  Dim wpOutOfUse As Boolean

  Dim wpInsertQry As String
  Dim wpDeleteQry As String
  Dim wpUpdateQry As String
  Dim wpSelectQry As String
  Dim wpSelectMax As String
  Dim wpSelectBy As String

  Dim wpDeleteSubTheme As String


#Region "Inicializadores"

  Public Property Id() As UInt32
    Set(ByVal value As UInt32)
      wpId = value
    End Set
    Get
      Return wpId
    End Get
  End Property
  Public Property ThemeName() As String
    Set(ByVal value As String)
      wpThemeName = value
    End Set
    Get
      Return wpThemeName
    End Get
  End Property
  Public Property Subject() As clsSubject
    Set(ByVal value As clsSubject)
      wpSubject = value
    End Set
    Get
      Return wpSubject
    End Get
  End Property

  Public Property AddTheme() As Boolean
    Set(ByVal value As Boolean)
      wpAddTheme = value
    End Set
    Get
      Return wpAddTheme
    End Get
  End Property
  ''' <summary>
  ''' Declared without a type, so the property is Object; the value is converted to Boolean when it
  ''' is stored in wpOutOfUse.
  ''' </summary>
  Public Property OutOfUse()
    Set(ByVal value)
      wpOutOfUse = value
    End Set
    Get
      Return wpOutOfUse
    End Get
  End Property

#End Region

#Region "Constructor y Destructor"

  Public Sub New()
    wpId = 0
    wpThemeName = ""
    wpSubject = New clsSubject
    wpAddTheme = False
    wpOutOfUse = False

    ' {0} is the subject id and {1} the theme name with quotes already doubled; idTheme is omitted
    ' so the database assigns it, and new rows always start in use.
    wpInsertQry = " INSERT INTO tblTheme " & _
                  " ([idSubject], [ThemeName], [OutOfUse]) " & _
                  " VALUES ({0},'{1}', FALSE) "
    ' Soft delete: the row stays in the table and only OutOfUse is set.
    wpDeleteQry = " UPDATE tblTheme " & _
                  " SET    [OutOfUse] = TRUE " & _
                  " WHERE  [idTheme] = {0}"
    ' Placeholders follow the argument order in Update: subject, name, TRUE/FALSE literal, then
    ' the id in the WHERE clause.
    wpUpdateQry = " UPDATE tblTheme " & _
                  " SET    [idSubject] = {0} " & _
                  " ,      [ThemeName] = '{1}' " & _
                  " ,      [OutOfUse] = {2} " & _
                  " WHERE  [idTheme] = {3} "
    wpSelectQry = " SELECT [idTheme] " & _
                  " ,      [idSubject] " & _
                  " ,      [ThemeName] " & _
                  " ,      [OutOfUse] " & _
                  " FROM   tblTheme " & _
                  " WHERE  [idTheme] = {0} "
    ' Save runs this right after its insert to read back an id; it returns the highest idTheme in
    ' the whole table.
    wpSelectMax = " SELECT MAX (T.[idTheme]) As [idTheme] " & _
                " FROM   tblTheme As T "
    ' {0} receives a complete condition; LoadBy starts it with " 1 = 1 " so each filter can be
    ' appended with AND.
    wpSelectBy = " SELECT [idTheme] " & _
                  " ,      [idSubject] " & _
                  " ,      [ThemeName] " & _
                  " ,      [OutOfUse] " & _
                  " FROM   tblTheme " & _
                  " WHERE  {0} "

    ' {0} is the theme id; only sub-themes of that theme that are still in use are switched to out
    ' of use.
    wpDeleteSubTheme = " UPDATE tblSubTheme As ST " & _
                      " SET    ST.[OutOfUse] = TRUE " & _
                      " WHERE  ST.[idSubTheme] IN ( " & _
                                "  SELECT     ST2.[idSubTheme] " & _
                                " FROM       tblSubTheme As ST2 " & _
                                " INNER JOIN tblTheme As T " & _
                                " ON         T.[idTheme] = ST2.[idTheme] " & _
                                " WHERE      ST2.OutOfUse = FALSE " & _
                                " AND        T.[idTheme] = {0} " & _
                                ") "

  End Sub

  ''' <summary>
  ''' Resets the fields to the constructor defaults and leaves the query templates untouched; Load
  ''' calls it on failure so no partial data survives.
  ''' </summary>
  Public Sub Dispose()
    wpId = 0
    wpThemeName = ""
    wpSubject = New clsSubject
    wpAddTheme = False
    wpOutOfUse = False
  End Sub

#End Region

#Region "Métodos de negocio"

  ''' <summary>
  ''' Looks up the row whose idTheme equals the current wpId. If no row matches, the fields keep
  ''' their previous values.
  ''' </summary>
  Public Sub Load()

    Dim str As String = wpSelectQry
    str = String.Format(str, wpId.ToString)

    Dim cn As New OleDbConnection(clsGeneral.ConnectionString)
    Dim cmd As New OleDbCommand(str, cn)
    Dim reader As OleDbDataReader

    Try
      cn.Open()
      cmd.CommandType = CommandType.Text
      reader = cmd.ExecuteReader
      With reader
        Do While .Read
          ' IIf evaluates both branches, then the chosen value is converted on assignment; DBNull
          ' becomes 0, "" or False. Only the subject's Id is filled, not its other data.
          wpId = IIf(IsDBNull(.Item("idTheme")), 0, .Item("idTheme"))
          wpSubject.Id = IIf(IsDBNull(.Item("idSubject")), 0, .Item("idSubject"))
          wpThemeName = IIf(IsDBNull(.Item("ThemeName")), "", .Item("ThemeName"))
          wpOutOfUse = IIf(IsDBNull(.Item("OutOfUse")), False, .Item("OutOfUse"))
        Loop
        .Close()
      End With
      cn.Close()
      cn.Dispose()

    Catch ex As Exception
      Call Dispose()
      reader = Nothing
      cmd.Dispose()
      If cn.State = ConnectionState.Open Then cn.Close()
      cn.Dispose()
      Throw New Exception(Me.GetType.ToString & ".Load: " & ex.Message, ex)
    End Try

  End Sub

  ''' <summary>
  ''' Matches on name only, including themes already out of use; if several rows match, the last one
  ''' read wins.
  ''' </summary>
  Public Sub LoadBy(ByVal prmThemeName As String)

    Dim cn As OleDbConnection = Nothing
    Dim cmd As OleDbCommand = Nothing
    Dim reader As OleDbDataReader = Nothing
    Dim str As String = ""
    Dim whr As String = " 1 = 1 "

    Try
      ' Doubling quotes keeps the name inside the SQL literal: O'Neil gives WHERE 1 = 1 AND
      ' ThemeName = 'O''Neil'. A Nothing name fails here and is rethrown wrapped.
      prmThemeName = prmThemeName.Replace("'", "''")

      whr = whr & " AND ThemeName = '" & prmThemeName & "'"

      str = wpSelectBy
      str = String.Format(str, whr)

      cn = New OleDbConnection(clsGeneral.ConnectionString)
      cmd = New OleDbCommand(str, cn)
      cmd.CommandType = CommandType.Text
      cn.Open()
      reader = cmd.ExecuteReader
      With reader
        Do While .Read
          wpId = IIf(IsDBNull(.Item("idTheme")), 0, .Item("idTheme"))
          wpSubject.Id = IIf(IsDBNull(.Item("idSubject")), 0, .Item("idSubject"))
          wpThemeName = IIf(IsDBNull(.Item("ThemeName")), "", .Item("ThemeName"))
          wpOutOfUse = IIf(IsDBNull(.Item("OutOfUse")), False, .Item("OutOfUse"))
        Loop
      End With
      reader.Close()
      reader = Nothing
      cmd.Dispose()
      cmd = Nothing
      If cn.State = ConnectionState.Open Then cn.Close()
      cn = Nothing

    Catch ex As Exception
      If reader IsNot Nothing Then reader.Close()
      reader = Nothing
      If cmd IsNot Nothing Then cmd.Dispose()
      cmd = Nothing
      If cn IsNot Nothing AndAlso cn.State = ConnectionState.Open Then cn.Close()
      cn = Nothing
      Throw New Exception(Me.GetType.ToString & ".LoadBy: " & ex.Message, ex)
    End Try

  End Sub

  ''' <summary>
  ''' Same lookup narrowed to one subject; the unsigned id is concatenated as plain digits, for
  ''' example AND idSubject = 7.
  ''' </summary>
  Public Sub LoadBy(ByVal prmThemeName As String, ByVal prmIdSubject As UInt32)

    Dim cn As OleDbConnection = Nothing
    Dim cmd As OleDbCommand = Nothing
    Dim reader As OleDbDataReader = Nothing
    Dim str As String = ""
    Dim whr As String = " 1 = 1 "

    Try
      prmThemeName = prmThemeName.Replace("'", "''")

      whr = whr & " AND ThemeName = '" & prmThemeName & "' AND idSubject = " & prmIdSubject

      str = wpSelectBy
      str = String.Format(str, whr)

      cn = New OleDbConnection(clsGeneral.ConnectionString)
      cmd = New OleDbCommand(str, cn)
      cmd.CommandType = CommandType.Text
      cn.Open()
      reader = cmd.ExecuteReader
      With reader
        Do While .Read
          wpId = IIf(IsDBNull(.Item("idTheme")), 0, .Item("idTheme"))
          wpSubject.Id = IIf(IsDBNull(.Item("idSubject")), 0, .Item("idSubject"))
          wpThemeName = IIf(IsDBNull(.Item("ThemeName")), "", .Item("ThemeName"))
          wpOutOfUse = IIf(IsDBNull(.Item("OutOfUse")), False, .Item("OutOfUse"))
        Loop
      End With
      reader.Close()
      reader = Nothing
      cmd.Dispose()
      cmd = Nothing
      If cn.State = ConnectionState.Open Then cn.Close()
      cn = Nothing

    Catch ex As Exception
      If reader IsNot Nothing Then reader.Close()
      reader = Nothing
      If cmd IsNot Nothing Then cmd.Dispose()
      cmd = Nothing
      If cn IsNot Nothing AndAlso cn.State = ConnectionState.Open Then cn.Close()
      cn = Nothing
      Throw New Exception(Me.GetType.ToString & ".LoadBy: " & ex.Message, ex)
    End Try

  End Sub

  ''' <summary>
  ''' Returns the new id but does not store it in wpId, so the caller must assign it before calling
  ''' Update or Delete. The id is the table's MAX after the insert on the same connection; a NULL
  ''' maximum returns 0.
  ''' </summary>
  Public Function Save() As UInt32

    Dim NewId As UInt32 = 0
    Dim reader As OleDbDataReader = Nothing

    Dim str As String = wpInsertQry
    ' Quotes in the name are doubled as in LoadBy; the subject id must already be set on
    ' wpSubject.
    str = String.Format(str, wpSubject.Id.ToString, Replace(wpThemeName, "'", "''"))

    Dim cn As New OleDbConnection(clsGeneral.ConnectionString)
    Dim cmd As New OleDbCommand(str, cn)

    Try
      cn.Open()
      cmd.CommandType = CommandType.Text
      cmd.ExecuteNonQuery()
      cmd.Dispose()
      cmd = Nothing

      str = wpSelectMax
      cmd = New OleDbCommand(str, cn)
      cmd.CommandType = CommandType.Text
      reader = cmd.ExecuteReader
      With reader
        Do While .Read
          NewId = IIf(IsDBNull(.Item("idTheme")), 0, .Item("idTheme"))
        Loop
      End With
      reader.Close()
      reader = Nothing
      cmd.Dispose()
      cmd = Nothing
      If cn.State = ConnectionState.Open Then cn.Close()
      cn.Dispose()
      cn = Nothing

      Return NewId

    Catch ex As Exception
      cmd.Dispose()
      cmd = Nothing
      If cn.State = ConnectionState.Open Then cn.Close()
      cn.Dispose()
      cn = Nothing
      Throw New Exception(Me.GetType.ToString & ".Save: " & ex.Message, ex)
    End Try

  End Function

  ''' <summary>
  ''' Overwrites subject, name and OutOfUse for the row with the current wpId, so the object should
  ''' first be loaded or given the id returned by Save.
  ''' </summary>
  Public Sub Update()

    Dim str As String = wpUpdateQry
    ' The Boolean becomes the literal TRUE or FALSE, because the template inserts {2} unquoted.
    str = String.Format(str, wpSubject.Id.ToString, Replace(wpThemeName, "'", "''"), _
                             IIf(wpOutOfUse, "TRUE", "FALSE"), _
                             wpId.ToString)

    Dim cn As New OleDbConnection(clsGeneral.ConnectionString)
    Dim cmd As New OleDbCommand(str, cn)

    Try
      cn.Open()
      cmd.CommandType = CommandType.Text
      cmd.ExecuteNonQuery()

      cmd.Dispose()
      cn.Close()
      cn.Dispose()
      cn = Nothing

    Catch ex As Exception
      cmd.Dispose()
      If cn.State = ConnectionState.Open Then cn.Close()
      cn.Dispose()
      cn = Nothing
      Throw New Exception(Me.GetType.ToString & ".Update: " & ex.Message, ex)
    End Try

  End Sub

  ''' <summary>
  ''' Both updates share one transaction, so either the sub-themes and the theme are all marked out
  ''' of use or nothing changes.
  ''' </summary>
  Public Sub Delete()
    Dim cn As OleDbConnection = Nothing
    Dim cmd As OleDbCommand = Nothing
    Dim trans As OleDbTransaction = Nothing

    Try
      cn = New OleDbConnection(clsGeneral.ConnectionString)
      cn.Open()
      trans = cn.BeginTransaction

      cmd = New OleDbCommand(String.Format(wpDeleteSubTheme, wpId), cn)
      cmd.CommandType = CommandType.Text
      cmd.Transaction = trans
      cmd.ExecuteNonQuery()
      cmd.Dispose()
      cmd = Nothing

      cmd = New OleDbCommand(String.Format(wpDeleteQry, wpId), cn)
      cmd.CommandType = CommandType.Text
      cmd.Transaction = trans
      cmd.ExecuteNonQuery()
      cmd.Dispose()
      cmd = Nothing

      trans.Commit()
      cn.Close()
      cn.Dispose()

    Catch ex As Exception
      ' The transaction exists only if the connection opened and BeginTransaction succeeded, hence
      ' the check before rolling back.
      If trans IsNot Nothing Then trans.Rollback()
      cmd = Nothing
      If cn IsNot Nothing AndAlso cn.State = ConnectionState.Open Then
        cn.Close()
        cn.Dispose()
      End If
      cn = Nothing
      Throw New Exception(Me.GetType.ToString & ".Delete: " & ex.Message, ex)
    End Try
  End Sub


#End Region


End Class
