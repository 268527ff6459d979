' Maps one row of tblReference to an in-memory object and moves it to and from an OLE DB database.
' Fields hold the row's columns, and the reference type is kept as a clsReferenceType whose Id is
' the foreign key. Each SQL statement is a format template that a method fills with String.Format
' before running it. Load reads by Id, the LoadBy overloads read by title (and optionally by
' type), Save inserts and returns the highest idReference, Update rewrites by Id, and Delete flags
' the row as out of use. Each call opens its own connection from clsGeneral.ConnectionString, and
' Save does not store the key it returns, so Id must be set by the caller or by LoadBy before
' Load, Update or Delete.
Imports System.Data
Imports System.Data.OleDb


Public Class clsReference

    '' Propiedades
    Private wpId As UInteger
    Public Property Id() As UInteger
        Get
            Return wpid
        End Get
        Set(value As UInteger)
            wpid = value
        End Set
    End Property

    ''' <summary>
    ''' Only the Id of this object is read or written in this class; it goes straight into the SQL
    ''' text of Save and Update.
    ''' </summary>
    Private wpReferenceType As clsReferenceType
    Public Property ReferenceType() As clsReferenceType
        Get
            Return wpReferenceType
        End Get
        Set(value As clsReferenceType)
            wpReferenceType = value
        End Set
    End Property

    Private wpReferenceTitle As String
    Public Property ReferenceTitle() As String
        Get
            Return wpReferenceTitle
        End Get
        Set(value As String)
            wpReferenceTitle = value
        End Set
    End Property

    Private wpAuthor As String
    Public Property Author() As String
        Get
            Return wpAuthor
        End Get
        Set(value As String)
            wpAuthor = value
        End Set
    End Property

    Private wpPublisher As String
    Public Property Publisher() As String
        Get
            Return wpPublisher
        End Get
        Set(value As String)
            wpPublisher = value
        End Set
    End Property

    ''' <summary>
    ''' Kept as text, not a date: it is written as a string parameter and read back with "" for
    ''' NULL.
    ''' </summary>
    Private wpPublisherDate As String
    Public Property PublisherDate() As String
        Get
            Return wpPublisherDate
        End Get
        Set(value As String)
            wpPublisherDate = value
        End Set
    End Property

    Private wpComment As String
    Public Property Comment() As String
        Get
            Return wpComment
        End Get
        Set(value As String)
            wpComment = value
        End Set
    End Property


    ''' <summary>
    ''' Filled only by the loads; Save and Update never write this column, and Delete changes the
    ''' database value but not this field.
    ''' </summary>
    Private wpOutOfUse As Boolean
    Public Property OutOfUse() As Boolean
        Get
            Return wpOutOfUse
        End Get
        Set(value As Boolean)
            wpOutOfUse = value
        End Set
    End Property

    '' Constructor
    Public Sub New()
        ''  para borrar
        wpId = 0
        ' Created here so the loads and the SQL builders can use wpReferenceType.Id without a null
        ' check.
        wpReferenceType = New clsReferenceType()

        ' Empty strings match what the loads store when a column is NULL, so a fresh object and a
        ' loaded empty row look the same.
        wpReferenceTitle = ""
        wpAuthor = ""
        wpPublisher = ""
        wpPublisherDate = ""
        wpComment = ""
        wpOutOfUse = False
    End Sub

    '' Propieades SQL
    Private wpInsertQry As String = " INSERT INTO tblReference " _
                     & " ([idReferenceType] , [ReferenceTitle] , [Author] , [Publisher] , [PublisherDate] , [Comment] ) " _
                     & "VALUES ({0},?,?,?,?,?) "

    ''' <summary>
    ''' No row is removed: {0} takes Id and the row stays in the table with OutOfUse set.
    ''' </summary>
    Private wpDeleteQry As String = " UPDATE tblReference " _
            & " SET OutOfUse = TRUE " _
            & " WHERE [idReference] = {0}"

    ''' <summary>
    ''' {0} and {1} are filled with the type Id and the row Id as text; the five ? are OLE DB
    ''' positional placeholders, bound by the order in which parameters are added, not by their
    ''' names.
    ''' </summary>
    Private wpUpdateQry As String = " UPDATE tblReference " _
                        & " SET " _
                        & " [idReferenceType] = {0} , [ReferenceTitle] = ? , [Author] = ? , [Publisher] = ? , [PublisherDate] = ? , [Comment] = ? " _
                        & " WHERE [idReference] = {1} "

    ''' <summary>
    ''' Same column list as wpSelectBy; the loads read each column by name, so both lists must keep
    ''' these names.
    ''' </summary>
    Private wpSelectQry As String = " SELECT " _
                                    & " [idReference] " _
                                    & " ,      [idReferenceType] " _
                                    & " ,      [ReferenceTitle] " _
                                    & " ,      [Author] " _
                                    & " ,      [Publisher] " _
                                    & " ,      [PublisherDate] " _
                                    & " ,      [Comment] " _
                                    & " ,      [OutOfUse] " _
                                    & " FROM    tblReference " _
                                    & " WHERE   [idReference] = {0} "

    ''' <summary>
    ''' {0} takes a whole WHERE expression; LoadBy starts it with "1 = 1" so each filter can simply
    ''' be appended with AND.
    ''' </summary>
    Private wpSelectBy As String = " SELECT [idReference] " _
                                   & " ,      [idReferenceType] " _
                                   & " ,      [ReferenceTitle] " _
                                   & " ,      [Author] " _
                                   & " ,      [Publisher] " _
                                   & " ,      [PublisherDate] " _
                                   & " ,      [Comment] " _
                                   & " ,      [OutOfUse] " _
                                   & " FROM   tblReference " _
                                   & " WHERE  {0} "

    ''' <summary>
    ''' Gives the largest idReference in the whole table; Save runs it on the same connection right
    ''' after its insert and treats the result as the new row's key.
    ''' </summary>
    Private wpSelectMax As String = " SELECT MAX(R.[idReference]) As [idReference] " _
                                    & " FROM   tblReference As R "


    '' Destructor
    Public Sub Dispose()
        ''  para borrar
        wpId = 0
        ' Resets every field, Id included, to the constructor's defaults; Load's error path calls
        ' it so a failed load leaves defaults rather than a mix of old and new values.
        wpReferenceType = New clsReferenceType()

        wpReferenceTitle = ""
        wpAuthor = ""
        wpPublisher = ""
        wpPublisherDate = ""
        wpComment = ""
        wpOutOfUse = False
    End Sub

    '' Métodos CRUD
    Public Sub Load()
        ' Id is formatted into the WHERE clause, so Id 0 gives "WHERE [idReference] = 0".
        Dim ldrQuery As String = wpSelectQry
        ldrQuery = String.Format(ldrQuery, wpId.ToString())

        Dim oConnection As New OleDbConnection(clsGeneral.ConnectionString)
        Dim oCommand As New OleDbCommand(ldrQuery, oConnection)
        Dim oDataReader As OleDbDataReader

        Try
            oConnection.Open()
            oCommand.CommandType = CommandType.Text
            oDataReader = oCommand.ExecuteReader()

            ' The key matches at most one row; when none matches (say Id 999 is absent), the loop
            ' body never runs and every field keeps its previous value.
            While oDataReader.Read()

                ' Each NULL column becomes 0, "" or False; IIf returns Object, which is converted
                ' to the field's type on assignment.
                wpReferenceType.Id = IIf(IsDBNull(oDataReader("idReferenceType")), 0, oDataReader("idReferenceType"))
                wpReferenceTitle = IIf(IsDBNull(oDataReader("ReferenceTitle")), "", oDataReader("ReferenceTitle"))
                wpAuthor = IIf(IsDBNull(oDataReader("Author")), "", oDataReader("Author"))
                wpPublisher = IIf(IsDBNull(oDataReader("Publisher")), "", oDataReader("Publisher"))
                wpPublisherDate = IIf(IsDBNull(oDataReader("PublisherDate")), "", oDataReader("PublisherDate"))
                wpComment = IIf(IsDBNull(oDataReader("Comment")), "", oDataReader("Comment"))
                wpOutOfUse = IIf(IsDBNull(oDataReader("OutOfUse")), False, oDataReader("OutOfUse"))

            End While

            oDataReader.Close()
            oDataReader = Nothing

            oConnection.Close()
            oConnection.Dispose()
            oConnection = Nothing
        Catch ex As Exception
            ''  para borrar
            Dispose()

            ' The Dispose call just above has already reset the fields; the reader is dropped and
            ' the connection closed only if it reached the open state.
            oDataReader = Nothing
            oCommand.Dispose()
            If oConnection.State = ConnectionState.Open Then
                oConnection.Close()
            End If
            oConnection.Dispose()
            oConnection = Nothing

            ' The new message is the type name, ".Load: " and the original message, and the
            ' original exception is kept as InnerException.
            Throw New Exception(Me.GetType.ToString & ".Load: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Looks a reference up by exact title; if several rows share it, the last row read wins, and
    ''' if none does, all fields, Id included, keep their values.
    ''' </summary>
    Public Sub LoadBy(ByVal prmReferenceTitle As String)
        Dim oConnection As OleDbConnection = Nothing
        Dim oCommand As OleDbCommand = Nothing
        Dim oDataReader As OleDbDataReader = Nothing
        Dim ldrCriteria As String = " 1 = 1 "
        Dim ldrQuery As String = ""

        Try
            ' For a title like "Atlas" the WHERE clause becomes " 1 = 1  AND ReferenceTitle = ?",
            ' with the title bound below rather than pasted into the text.
            ldrCriteria &= " AND ReferenceTitle = ?"

            ldrQuery = wpSelectBy
            ldrQuery = String.Format(ldrQuery, ldrCriteria)

            oConnection = New OleDbConnection(clsGeneral.ConnectionString)
            oCommand = New OleDbCommand(ldrQuery, oConnection)
            oCommand.CommandType = CommandType.Text
            oCommand.Parameters.AddWithValue("@ReferenceTitle", prmReferenceTitle)
            oConnection.Open()
            oDataReader = oCommand.ExecuteReader()

            While oDataReader.Read()
                ' Unlike Load, the key is read back here, so after a match the object is ready for
                ' Update or Delete.
                wpId = IIf(IsDBNull(oDataReader("idReference")), 0, oDataReader("idReference"))
                wpReferenceType.Id = IIf(IsDBNull(oDataReader("idReferenceType")), 0, oDataReader("idReferenceType"))
                wpReferenceTitle = IIf(IsDBNull(oDataReader("ReferenceTitle")), "", oDataReader("ReferenceTitle"))
                wpAuthor = IIf(IsDBNull(oDataReader("Author")), "", oDataReader("Author"))
                wpPublisher = IIf(IsDBNull(oDataReader("Publisher")), "", oDataReader("Publisher"))
                wpPublisherDate = IIf(IsDBNull(oDataReader("PublisherDate")), "", oDataReader("PublisherDate"))
                wpComment = IIf(IsDBNull(oDataReader("Comment")), "", oDataReader("Comment"))
                wpOutOfUse = IIf(IsDBNull(oDataReader("OutOfUse")), False, oDataReader("OutOfUse"))

            End While

            oDataReader.Close()
            oDataReader = Nothing

            oCommand.Dispose()
            oCommand = Nothing

            If oConnection.State = ConnectionState.Open Then
                oConnection.Close()
            End If
            oConnection.Dispose()
            oConnection = Nothing
        Catch ex As Exception
            ' Each object is checked for Nothing because the failure may happen before it was
            ' created, for example in Open.
            If oDataReader IsNot Nothing Then
                oDataReader.Close()
            End If
            oDataReader = Nothing

            If oCommand IsNot Nothing Then
                oCommand.Dispose()
            End If
            oCommand = Nothing

            If oConnection IsNot Nothing Then
                If oConnection.State = ConnectionState.Open Then
                    oConnection.Close()
                End If
                oConnection.Dispose()
            End If
            oConnection = Nothing

            Throw New Exception(Me.GetType.ToString & ".LoadBy: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Narrows the title match to one reference type; the type number is concatenated into the SQL
    ''' text, so 3 adds "AND idReferenceType = 3", and only the title is a bound parameter.
    ''' </summary>
    Public Sub LoadBy(ByVal prmReferenceTitle As String, ByVal prmidReferenceType As UInteger)
        Dim oConnection As OleDbConnection = Nothing
        Dim oCommand As OleDbCommand = Nothing
        Dim oDataReader As OleDbDataReader = Nothing
        Dim ldrCriteria As String = " 1 = 1 "
        Dim ldrQuery As String = ""

        Try
            ldrCriteria &= " AND ReferenceTitle = ? AND idReferenceType = " & prmidReferenceType

            ldrQuery = wpSelectBy
            ldrQuery = String.Format(ldrQuery, ldrCriteria)

            oConnection = New OleDbConnection(clsGeneral.ConnectionString)
            oCommand = New OleDbCommand(ldrQuery, oConnection)
            oCommand.CommandType = CommandType.Text
            ' The single ? in the criteria is the title, so this is the only parameter added.
            oCommand.Parameters.AddWithValue("@ReferenceTitle", prmReferenceTitle)
            oConnection.Open()
            oDataReader = oCommand.ExecuteReader()

            While oDataReader.Read()
                wpId = IIf(IsDBNull(oDataReader("idReference")), 0, oDataReader("idReference"))
                wpReferenceType.Id = IIf(IsDBNull(oDataReader("idReferenceType")), 0, oDataReader("idReferenceType"))
                wpReferenceTitle = IIf(IsDBNull(oDataReader("ReferenceTitle")), "", oDataReader("ReferenceTitle"))
                wpAuthor = IIf(IsDBNull(oDataReader("Author")), "", oDataReader("Author"))
                wpPublisher = IIf(IsDBNull(oDataReader("Publisher")), "", oDataReader("Publisher"))
                wpPublisherDate = IIf(IsDBNull(oDataReader("PublisherDate")), "", oDataReader("PublisherDate"))
                wpComment = IIf(IsDBNull(oDataReader("Comment")), "", oDataReader("Comment"))
                wpOutOfUse = IIf(IsDBNull(oDataReader("OutOfUse")), False, oDataReader("OutOfUse"))

            End While

            oDataReader.Close()
            oDataReader = Nothing

            oCommand.Dispose()
            oCommand = Nothing

            If oConnection.State = ConnectionState.Open Then
                oConnection.Close()
            End If
            oConnection.Dispose()
            oConnection = Nothing
        Catch ex As Exception
            If oDataReader IsNot Nothing Then
                oDataReader.Close()
            End If
            oDataReader = Nothing

            If oCommand IsNot Nothing Then
                oCommand.Dispose()
            End If
            oCommand = Nothing

            If oConnection IsNot Nothing Then
                If oConnection.State = ConnectionState.Open Then
                    oConnection.Close()
                End If
                oConnection.Dispose()
            End If
            oConnection = Nothing

            Throw New Exception(Me.GetType.ToString & ".LoadBy: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts the current fields as a new row and returns the key read back by wpSelectMax; wpId
    ''' is not changed, so the caller must assign the result to Id before Update or Delete.
    ''' </summary>
    Public Function Save() As UInteger
        Dim ldrQuery As String = wpInsertQry

        Dim oConnection As New OleDbConnection()
        Dim oCommand As New OleDbCommand()
        Dim oDataReader As OleDbDataReader = Nothing
        Dim idReference As UInteger = 0

        Try
            ' The type Id goes into VALUES as text ({0}); If(x, "") turns a Nothing field into an
            ' empty string so no parameter is passed as a null value.
            ldrQuery = String.Format(ldrQuery, wpReferenceType.Id.ToString())
            oConnection = New OleDbConnection(clsGeneral.ConnectionString)
            oCommand = New OleDbCommand(ldrQuery, oConnection)
            ' The parameters must stay in the order of the ? placeholders: title, author,
            ' publisher, date, comment.
            oCommand.Parameters.AddWithValue("@ReferenceTitle", If(wpReferenceTitle, ""))
            oCommand.Parameters.AddWithValue("@Author", If(wpAuthor, ""))
            oCommand.Parameters.AddWithValue("@Publisher", If(wpPublisher, ""))
            oCommand.Parameters.AddWithValue("@PublisherDate", If(wpPublisherDate, ""))
            oCommand.Parameters.AddWithValue("@Comment", If(wpComment, ""))
            oConnection.Open()
            oCommand.CommandType = CommandType.Text
            oCommand.ExecuteNonQuery()
            ' The second command reuses the connection that is still open from the insert.
            oCommand = Nothing

            ldrQuery = wpSelectMax
            oCommand = New OleDbCommand(ldrQuery, oConnection)
            oCommand.CommandType = CommandType.Text

            oDataReader = oCommand.ExecuteReader()
            ' MAX returns a single row, so the loop assigns at most once; the value is converted
            ' to UInteger on assignment.
            While oDataReader.Read()
                idReference = oDataReader("idReference")
            End While

            oDataReader.Close()

            oDataReader = Nothing
            oCommand.Dispose()
            oCommand = Nothing

            If oConnection.State = ConnectionState.Open Then
                oConnection.Close()
            End If
            oConnection.Dispose()
            oConnection = Nothing

            ' Connection and reader are already closed here, so the caller gets only the key.
            Return idReference
        Catch ex As Exception
            If oDataReader IsNot Nothing Then
                oDataReader.Close()
            End If
            oDataReader = Nothing

            oCommand.Dispose()
            oCommand = Nothing
            If oConnection.State = ConnectionState.Open Then
                oConnection.Close()
            End If
            oConnection.Dispose()
            oConnection = Nothing

            Throw New Exception(Me.GetType.ToString & ".Save: " & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Rewrites the type and the five text columns of the row whose key is Id; OutOfUse is left as
    ''' it is, and an Id with no row changes nothing without raising an error.
    ''' </summary>
    Public Sub Update()
        Dim ldrQuery As String = wpUpdateQry
        ldrQuery = String.Format(ldrQuery, wpReferenceType.Id.ToString(), wpId.ToString())

        Dim oConnection As New OleDbConnection(clsGeneral.ConnectionString)
        Dim oCommand As New OleDbCommand(ldrQuery, oConnection)
        ' Parameters are bound before the Try in the same positional order as the ? placeholders
        ' in wpUpdateQry.
        oCommand.Parameters.AddWithValue("@ReferenceTitle", If(wpReferenceTitle, ""))
        oCommand.Parameters.AddWithValue("@Author", If(wpAuthor, ""))
        oCommand.Parameters.AddWithValue("@Publisher", If(wpPublisher, ""))
        oCommand.Parameters.AddWithValue("@PublisherDate", If(wpPublisherDate, ""))
        oCommand.Parameters.AddWithValue("@Comment", If(wpComment, ""))
        Try
            oConnection.Open()
            oCommand.CommandType = CommandType.Text
            oCommand.ExecuteNonQuery()
            ' Command and connection are released on success as well, since each call opens a new
            ' connection.
            oCommand.Dispose()
            oConnection.Close()
            oConnection.Dispose()
            oConnection = Nothing
        Catch ex As Exception
            oCommand.Dispose()
            If oConnection.State = ConnectionState.Open Then
                oConnection.Close()
            End If
            oConnection.Dispose()
            oConnection = Nothing

            Throw New Exception(Me.GetType.ToString & ".Update: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Flags the row with key Id as out of use instead of removing it; reload the object to see
    ''' OutOfUse become True.
    ''' </summary>
    Public Sub Delete()
        Dim ldrQuery As String = wpDeleteQry
        ldrQuery = String.Format(ldrQuery, wpId.ToString())

        Dim oConnection As New OleDbConnection(clsGeneral.ConnectionString)
        Dim oCommand As New OleDbCommand(ldrQuery, oConnection)
        Try
            oConnection.Open()
            oCommand.CommandType = CommandType.Text
            ' ExecuteNonQuery's affected-row count is ignored, so an Id with no row returns
            ' normally.
            oCommand.ExecuteNonQuery()
            oCommand.Dispose()
            oConnection.Close()
            oConnection.Dispose()
            oConnection = Nothing
        Catch ex As Exception
            oCommand.Dispose()
            If oConnection.State = ConnectionState.Open Then
                oConnection.Close()
            End If
            oConnection.Dispose()
            oConnection = Nothing

            ' As in the other methods, the error is rethrown after cleanup, with the method name
            ' added and the original kept as InnerException.
            Throw New Exception(Me.GetType.ToString & ".Delete: " & ex.Message, ex)
        End Try
    End Sub

End Class
