' Holds a list of clsTheme objects and fills it from the tblTheme table through OleDb. There are
' four ways to load: all themes, the themes of one subject, the themes reached from a list of
' question ids, and the themes with a given name. Each loader opens its own connection, reads the
' rows in order, builds one clsTheme per row and appends it with Add. None of them clears the list
' first, so calling loaders one after another adds to what is already there. The CollectionBase
' hooks reject any item whose runtime type is not exactly clsTheme.
Option Explicit On

Imports System.Data
Imports System.Data.OleDb

Public Class clsThemesCol
    Inherits CollectionBase


    ''' <summary>
    ''' Selects every theme, sorted by name, with no filter; used by Load.
    ''' </summary>
    Private wpSelectQry As String = _
        " SELECT " & _
        "  [idTheme] " & _
        " , " & _
        "       [idSubject] " & _
        " , " & _
        "       [ThemeName] " & _
        " , " & _
        "       [OutOfUse] " & _
        " FROM " & _
        "     tblTheme " & _
        " ORDER BY" & _
        " [ThemeName] "

    ''' <summary>
    ''' The {0} placeholder is filled by String.Format with the numeric subject id, so the text sent
    ''' to the database already holds the number.
    ''' </summary>
    Private wpSelectQryWhere As String = _
        " SELECT " & _
        "  [idTheme] " & _
        " , " & _
        "       [idSubject] " & _
        " , " & _
        "       [ThemeName] " & _
        " , " & _
        "       [OutOfUse] " & _
        " FROM " & _
        "    tblTheme " & _
        " WHERE" & _
        "    [idSubject] = {0} " & _
        " ORDER BY" & _
        " [ThemeName] "

    ''' <summary>
    ''' Joins each theme to its sub-themes and then to their questions, so a theme matches when any
    ''' of its questions is in the list. DISTINCT keeps a theme to one row when several listed
    ''' questions share it. {0} must be a whole condition on Q.[idQuestion], built by
    ''' LoadByidQuestionList.
    ''' </summary>
    Private wpSelectByQuestionList As String = _
        " SELECT " & _
        " DISTINCT " & _
        "             T.[idTheme] " & _
        " , " & _
        "          T.[idSubject] " & _
        " , " & _
        "          T.[ThemeName] " & _
        " , " & _
        "          T.[OutOfUse] " & _
        " FROM " & _
        "    ((" & _
        " tblTheme As  T " & _
        " INNER JOIN " & _
        " tblSubTheme As ST " & _
        " ON " & _
        "         ST.[idTheme] = T.[idTheme] " & _
        ") " & _
        " INNER JOIN " & _
        " tblQuestion As Q " & _
        " ON " & _
        "         Q.[idSubTheme] = ST.[idSubTheme] " & _
        ") " & _
        " WHERE " & _
        "      {0} " '[idQuestion] In (...)
    ''' <summary>
    ''' {0} takes a whole WHERE condition, such as " 1 = 1  AND ThemeName = ?" from LoadBy.
    ''' </summary>
    Private wpSelectBy As String = _
        " SELECT " & _
        "[idTheme] " & _
        " , " & _
        "     [idSubject] " & _
        " , " & _
        "     [ThemeName] " & _
        " , " & _
        "     [OutOfUse] " & _
        " FROM " & _
        "  tblTheme " & _
        " WHERE " & _
        " {0} "

    Public Sub New()
        MyBase.New()

    End Sub

    ''' <summary>
    ''' Index must be between 0 and Count - 1, otherwise CollectionBase throws. A set passes through
    ''' OnValidate and OnSet before it is stored.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As clsTheme
        Get
            Return CType(List(index), clsTheme)
        End Get
        Set(ByVal value As clsTheme)
            List(index) = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the position the new item was given. OnValidate and OnInsert run first, so a wrong
    ''' type throws before anything is added.
    ''' </summary>
    Public Function Add(ByVal value As clsTheme) As Integer
        Return (List.Add(value))
    End Function

    ''' <summary>
    ''' Returns -1 when the item is not in the list.
    ''' </summary>
    Public Function indexof(ByVal value As clsTheme) As Integer
        Return (List.IndexOf(value))
    End Function

    Public Sub Remove(ByVal value As clsTheme)
        List.Remove(value)
    End Sub

    Public Function Contains(ByVal Value As clsTheme) As Boolean
        Return (List.Contains(Value))
    End Function

    ''' <summary>
    ''' The test compares exact types, so a subclass of clsTheme is rejected too. A Nothing value
    ''' throws NullReferenceException at GetType and not ArgumentException.
    ''' </summary>
    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        If value.GetType IsNot Type.GetType("GarneTo.clsTheme") Then
            Throw New ArgumentException("Value must be of type clsTheme.", _
                                            "value")
        End If
    End Sub

    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        If value.GetType IsNot Type.GetType("GarneTo.clsTheme") Then
            Throw New ArgumentException("Value must be of type clsTheme.", _
                                            "value")
        End If
    End Sub

    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        If newValue.GetType IsNot Type.GetType("GarneTo.clsTheme") Then
            Throw New ArgumentException("newValue must be of type clsTheme.", _
                                            "newValue")
        End If
    End Sub

    ''' <summary>
    ''' CollectionBase calls this before insert, remove and set, so every write passes through this
    ''' check in addition to the more specific hook.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByVal value As Object)
        If value.GetType IsNot Type.GetType("GarneTo.clsTheme") Then
            Throw New ArgumentException("value must be of type clsTheme.")
        End If
    End Sub

    ''' <summary>
    ''' Appends every theme in the table. Unlike the other loaders it also calls Subject.Load for
    ''' each row, so the subject details are filled in while the reader is still open.
    ''' </summary>
    Public Sub Load()

        Dim cmd As OleDbCommand
        Dim cnn As OleDbConnection = New OleDbConnection(clsGeneral.ConnectionString)

        cmd = New OleDbCommand(Me.wpSelectQry, cnn)
        cmd.CommandType = CommandType.Text

        Dim dar As OleDbDataReader
        Dim oTheme As clsTheme
        Try
            cnn.Open()
            dar = cmd.ExecuteReader()
            With dar
                Do While .Read()
                    oTheme = New clsTheme
                    oTheme.Id = dar("idTheme")
                    oTheme.Subject.Id = dar("idSubject")
                    ' Needs Subject.Id to be set on the line above, because it loads the subject
                    ' by that id.
                    oTheme.Subject.Load()
                    ' A null name becomes "" and a null OutOfUse becomes False. The id columns are
                    ' read without a null check, so a null there fails the conversion and goes to
                    ' the Catch.
                    oTheme.ThemeName = IIf(IsDBNull(dar("ThemeName")), "", dar("ThemeName"))
                    oTheme.OutOfUse = IIf(IsDBNull(dar("OutOfUse")), False, dar("OutOfUse"))
                    Me.Add(oTheme)
                    oTheme = Nothing
                Loop
            End With
            dar = Nothing
            cmd.Dispose()
            cnn.Close()
            cnn.Dispose()
        Catch ex As Exception
            cmd.Dispose()
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
            cnn.Dispose()
            cnn = Nothing
            Throw New Exception("clsThemesCol.Load: " & ex.Message.ToString, ex)
        End Try

    End Sub
    ''' <summary>
    ''' Appends only the themes whose idSubject equals the given id, sorted by name. Only Subject.Id
    ''' is set and the subject is not loaded, so any other subject data stays at whatever clsTheme
    ''' gives by default.
    ''' </summary>
    Public Sub Load_WhereID(ByVal idSubject As Integer)

        Dim strSQL As String
        strSQL = Me.wpSelectQryWhere

        ' For example, idSubject 5 gives "WHERE [idSubject] = 5".
        strSQL = String.Format(strSQL, idSubject)
        Dim cnn As OleDbConnection = New OleDbConnection(clsGeneral.ConnectionString)
        Dim cmd As OleDbCommand

        cmd = New OleDbCommand(strSQL, cnn)
        cmd.CommandType = CommandType.Text

        Dim dar As OleDbDataReader
        Dim oTheme As clsTheme
        Try
            '---Abrimos el Objeto de Conexión------
            cnn.Open()
            '---Abrimos el Data Reader con el Query-------
            dar = cmd.ExecuteReader()
            With dar
                Do While .Read()
                    oTheme = New clsTheme
                    oTheme.Id = dar("idTheme")
                    oTheme.Subject.Id = dar("idSubject")
                    oTheme.ThemeName = IIf(IsDBNull(dar("ThemeName")), "", dar("ThemeName"))
                    oTheme.OutOfUse = IIf(IsDBNull(dar("OutOfUse")), False, dar("OutOfUse"))
                    Me.Add(oTheme)
                    oTheme = Nothing
                Loop
            End With
            '-----Cerramos el Data Reader-------
            dar = Nothing
            '-----Liberamos el Command---------
            cmd.Dispose()
            '----Cerramos la conexion------------
            cnn.Close()
            cnn.Dispose()
        Catch ex As Exception
            cmd.Dispose()
            '-----ckeckeamos que la conexion no este abierta
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
            cnn.Dispose()
            cnn = Nothing
            Throw New Exception("clsThemesCol.Load: " & ex.Message.ToString, ex)

        End Try

    End Sub

    ''' <summary>
    ''' Appends each theme that has at least one question whose id is in the list. A Nothing list
    ''' throws at Count, before the Try, so that error is not wrapped.
    ''' </summary>
    Public Sub LoadByidQuestionList(ByVal prmidsQuestion As ArrayList)
        ' An empty list loads nothing, since an empty In list is not valid SQL.
        If prmidsQuestion.Count = 0 Then Exit Sub

        Dim strSQL As String
        Dim objConn As OleDbConnection = Nothing
        Dim objComm As OleDbCommand = Nothing
        Dim objDR As OleDbDataReader = Nothing
        Dim oTheme As clsTheme = Nothing
        Dim strCriteria As String = " Q.[idQuestion] In ("
        strSQL = ""

        Try
            ' Adds one "?" placeholder per list element. For two ids the criteria becomes "
            ' Q.[idQuestion] In (?, ?, ".
            For Each idQuestion As String In prmidsQuestion
                'Añadimos al array el parámetro del filtrado
                strCriteria = strCriteria & "?, "
            Next
            ' Trim drops the final space and Remove drops the final comma. For three ids, "
            ' Q.[idQuestion] In (?, ?, ?, " becomes "Q.[idQuestion] In (?, ?, ?" and then gets its
            ' ")".
            strCriteria = Trim(strCriteria).Remove(Len(Trim(strCriteria)) - 1)
            strCriteria = strCriteria & ")"

            strSQL = wpSelectByQuestionList
            strSQL = String.Format(strSQL, strCriteria)


            objConn = New OleDbConnection(clsGeneral.ConnectionString)
            objComm = New OleDbCommand(strSQL, objConn)
            objComm.CommandType = CommandType.Text
            Dim intParam As Integer = 0
            ' OleDb binds "?" placeholders by position and not by name, so the parameters must be
            ' added in the same order as the list. The numbered names only keep them apart. Each
            ' element is turned into a String by the For Each, and the provider converts it to the
            ' column's type.
            For Each idQuestion As String In prmidsQuestion
                objComm.Parameters.AddWithValue("@idQuestion" & intParam.ToString(), idQuestion)
                intParam += 1
            Next

            objConn.Open()
            objDR = objComm.ExecuteReader

            With objDR
                While .Read
                    oTheme = New clsTheme

                    ' A null id or subject id becomes 0, a null name becomes "" and a null
                    ' OutOfUse becomes False. Subject.Load is not called here.
                    oTheme.Id = IIf(IsDBNull(objDR("idTheme")), 0, objDR("idTheme"))
                    oTheme.Subject.Id = IIf(IsDBNull(objDR("idSubject")), 0, objDR("idSubject"))
                    oTheme.ThemeName = IIf(IsDBNull(objDR("ThemeName")), "", objDR("ThemeName"))
                    oTheme.OutOfUse = IIf(IsDBNull(objDR("OutOfUse")), False, objDR("OutOfUse"))
                    Me.Add(oTheme)

                    oTheme = Nothing

                End While
            End With

            objDR.Close()
            objDR = Nothing
            objComm.Dispose()
            objComm = Nothing
            If objConn.State = ConnectionState.Open Then objConn.Close()
            objConn = Nothing

        Catch oEx As System.Exception
            objDR = Nothing
            objComm = Nothing
            If objConn IsNot Nothing AndAlso objConn.State = ConnectionState.Open Then objConn.Close()
            objConn = Nothing
            Throw New Exception(Me.GetType.ToString & ".LoadByidQuestionList: " _
                                & oEx.Message, oEx)
        End Try


    End Sub

    ''' <summary>
    ''' Appends the themes whose ThemeName is exactly equal to prmThemeName, in whatever order the
    ''' database returns them, since wpSelectBy has no ORDER BY.
    ''' </summary>
    Public Sub LoadBy(ByVal prmThemeName As String)

        Dim strSQL As String
        Dim objConn As OleDbConnection = Nothing
        Dim objComm As OleDbCommand = Nothing
        Dim objDR As OleDbDataReader = Nothing
        Dim oTheme As clsTheme = Nothing
        ' " 1 = 1 " is always true, so each filter can be added with AND without checking whether
        ' one came before it.
        Dim strCriteria As String = " 1 = 1 "
        strSQL = ""
        Try

            strCriteria = strCriteria & " AND ThemeName = ?"

            strSQL = wpSelectBy
            strSQL = String.Format(strSQL, strCriteria)


            objConn = New OleDbConnection(clsGeneral.ConnectionString)
            objComm = New OleDbCommand(strSQL, objConn)
            objComm.CommandType = CommandType.Text
            ' This is the only "?" in the query, so it binds to ThemeName.
            objComm.Parameters.AddWithValue("@ThemeName", prmThemeName)

            objConn.Open()
            objDR = objComm.ExecuteReader

            With objDR
                While .Read
                    oTheme = New clsTheme

                    oTheme.Id = IIf(IsDBNull(objDR("idTheme")), 0, objDR("idTheme"))
                    oTheme.Subject.Id = IIf(IsDBNull(objDR("idSubject")), 0, objDR("idSubject"))
                    oTheme.ThemeName = IIf(IsDBNull(objDR("ThemeName")), "", objDR("ThemeName"))
                    oTheme.OutOfUse = IIf(IsDBNull(objDR("OutOfUse")), False, objDR("OutOfUse"))
                    Me.Add(oTheme)

                    oTheme = Nothing

                End While
            End With

            objDR.Close()
            objDR = Nothing
            objComm.Dispose()
            objComm = Nothing
            If objConn.State = ConnectionState.Open Then objConn.Close()
            objConn = Nothing

        Catch oEx As System.Exception
            If objDR IsNot Nothing Then objDR.Close()
            objDR = Nothing
            If objComm IsNot Nothing Then objComm.Dispose()
            objComm = Nothing
            If objConn IsNot Nothing AndAlso objConn.State = ConnectionState.Open Then objConn.Close()
            objConn = Nothing
            Throw New Exception(Me.GetType.ToString & ".LoadBy: " _
                                & oEx.Message, oEx)
        End Try
    End Sub

    ''' <summary>
    ''' Same as the one-argument LoadBy, but the subject must match as well. Because the id is a
    ''' UInt32, it cannot be negative.
    ''' </summary>
    Public Sub LoadBy(ByVal prmThemeName As String, ByVal prmIdSubject As UInt32)

        Dim strSQL As String
        Dim objConn As OleDbConnection = Nothing
        Dim objComm As OleDbCommand = Nothing
        Dim objDR As OleDbDataReader = Nothing
        Dim oTheme As clsTheme = Nothing
        Dim strCriteria As String = " 1 = 1 "
        strSQL = ""
        Try

            ' The subject id is written into the text as a number and is not a parameter. For name
            ' "Algebra" and subject 7 the criteria becomes " 1 = 1  AND ThemeName = ? AND
            ' idSubject = 7", and the name is bound to the single "?".
            strCriteria = strCriteria & " AND ThemeName = ? AND idSubject = " & prmIdSubject

            strSQL = wpSelectBy
            strSQL = String.Format(strSQL, strCriteria)


            objConn = New OleDbConnection(clsGeneral.ConnectionString)
            objComm = New OleDbCommand(strSQL, objConn)
            objComm.CommandType = CommandType.Text
            objComm.Parameters.AddWithValue("@ThemeName", prmThemeName)

            objConn.Open()
            objDR = objComm.ExecuteReader

            With objDR
                While .Read
                    oTheme = New clsTheme

                    oTheme.Id = IIf(IsDBNull(objDR("idTheme")), 0, objDR("idTheme"))
                    oTheme.Subject.Id = IIf(IsDBNull(objDR("idSubject")), 0, objDR("idSubject"))
                    oTheme.ThemeName = IIf(IsDBNull(objDR("ThemeName")), "", objDR("ThemeName"))
                    oTheme.OutOfUse = IIf(IsDBNull(objDR("OutOfUse")), False, objDR("OutOfUse"))
                    Me.Add(oTheme)

                    oTheme = Nothing

                End While
            End With

            objDR.Close()
            objDR = Nothing
            objComm.Dispose()
            objComm = Nothing
            If objConn.State = ConnectionState.Open Then objConn.Close()
            objConn = Nothing

        Catch oEx As System.Exception
            If objDR IsNot Nothing Then objDR.Close()
            objDR = Nothing
            If objComm IsNot Nothing Then objComm.Dispose()
            objComm = Nothing
            If objConn IsNot Nothing AndAlso objConn.State = ConnectionState.Open Then objConn.Close()
            objConn = Nothing
            ' The message prefix is the same as in the one-argument overload, so it does not show
            ' which overload failed.
            Throw New Exception(Me.GetType.ToString & ".LoadBy: " _
                                & oEx.Message, oEx)
        End Try
    End Sub
End Class
