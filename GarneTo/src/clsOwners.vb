' Represents one row of tblOwners, keyed by the Id of the clsInstructor held in OwnerKey, with a
' Name and a Visible flag. Load, Save, Update and Delete each open their own connection and build
' SQL from templates. Ids and the Visible flag are formatted into the text, and Name is bound as a
' ? parameter. OwnerKey.Id must be set before any of them is called. Delete removes the owner's
' appointments and the owner row together in one transaction.
Imports System.Data
Imports System.Exception
Imports System.Data.OleDb

Public Class clsOwners

    ''' <summary>
    ''' Only the Id of this instructor is used by the SQL below. Its other fields are not read or
    ''' written here.
    ''' </summary>
    Private wpOwnerKey As clsInstructor
    Public Property OwnerKey() As clsInstructor
        Get
            Return wpOwnerKey
        End Get
        Set(ByVal Value As clsInstructor)
            wpOwnerKey = Value
        End Set
    End Property

    Private wpName As String
    Public Property Name() As String
        Get
            Return wpName
        End Get
        Set(ByVal Value As String)
            wpName = Value
        End Set
    End Property

    Private wpVisible As Boolean
    Public Property Visible() As Boolean
        Get
            Return wpVisible
        End Get
        Set(ByVal Value As Boolean)
            wpVisible = Value
        End Set
    End Property


    ''' <summary>
    ''' In every template, the {n} slots are filled by String.Format with numbers or Booleans. Name
    ''' always travels through the single ? placeholder.
    ''' </summary>
    Private wpSelectCMD As String = " SELECT    [OwnerKey] " & _
                                    ",          [Name] " & _
                                    ",          [Visible] " & _
                                    " FROM      tblOwners " & _
                                    " WHERE     [OwnerKey] = {0} "

    Private wpInsertCMD As String = " INSERT INTO   tblOwners " & _
                                    "              ([OwnerKey] " & _
                                    ",              [Name] " & _
                                    ",              [Visible]) " & _
                                    " VALUES       ({0}, ?, {1}) "

    Private wpUpdateCmd As String = " UPDATE    tblOwners " & _
                                    " SET       [Name] = ? " & _
                                    ",          [Visible] = {0} " & _
                                    " WHERE     [OwnerKey] = {1} "

    Private wpDeleteCmd As String = " DELETE FROM   tblOwners " & _
                                    " WHERE         [OwnerKey] = {0} "

    Private wpDeleteAppointments As String = " DELETE  FROM tblAppointments " & _
                                     " WHERE        [OwnerKey] = {0} "


    Public Sub New()

        wpOwnerKey = New clsInstructor
        wpName = ""
        wpVisible = False

    End Sub

    ''' <summary>
    ''' Resets the fields to their constructor defaults rather than releasing resources. OwnerKey
    ''' becomes a new, separate clsInstructor.
    ''' </summary>
    Public Sub Dispose()

        wpOwnerKey = New clsInstructor
        wpName = ""
        wpVisible = False

    End Sub


    ''' <summary>
    ''' Reads the row for OwnerKey.Id into this object. If no row matches, the current values are
    ''' left unchanged.
    ''' </summary>
    Public Sub Load()

        Dim wlCMD As String

        wlCMD = wpSelectCMD
        wlCMD = String.Format(wlCMD, Me.OwnerKey.Id)

        Dim wlConnection As New OleDb.OleDbConnection(clsGeneral.ConnectionString())
        Dim wlCommand As New OleDb.OleDbCommand(wlCMD, wlConnection)
        Dim wlReader As OleDb.OleDbDataReader

        Try

            wlConnection.Open()
            wlCommand.CommandType = System.Data.CommandType.Text
            wlReader = wlCommand.ExecuteReader()

            ' If several rows shared a key, the last one read would win.
            While (wlReader.Read)

                ' A NULL key is stored as 0, and a NULL Visible as False.
                Me.OwnerKey.Id = IIf(IsDBNull(wlReader.Item("OwnerKey")) = True, 0, wlReader.Item("OwnerKey"))
                Me.Name = IIf(IsDBNull(wlReader.Item("Name")) = True, "", wlReader.Item("Name"))
                Me.Visible = IIf(IsDBNull(wlReader.Item("Visible")) = True, False, _
                                 wlReader.Item("Visible"))

            End While

            wlReader.Close()
            wlReader = Nothing

            wlConnection.Close()
            wlConnection.Dispose()
            wlConnection = Nothing

        Catch ex As Exception

            ' On failure, the object is reset through Dispose before the error is raised again.
            ' The caller's OwnerKey instance is replaced, so the key has to be set again before
            ' retrying.
            Dispose()

            wlReader = Nothing

            wlCommand.Dispose()

            If wlConnection.State() = ConnectionState.Open Then

                wlConnection.Close()

            End If

            wlConnection.Dispose()
            wlConnection = Nothing

            Throw New Exception(Me.GetType().ToString() & ".Load: " & ex.Message(), ex)

        End Try

    End Sub

    ''' <summary>
    ''' Always inserts a new row. Update is the method that changes an existing one.
    ''' </summary>
    Public Sub Save()

        Dim wlCMD As String

        wlCMD = wpInsertCMD
        ' Visible is formatted as the text True or False and written into VALUES without quotes.
        ' For example, key 7 and visible gives "VALUES (7, ?, True)".
        wlCMD = String.Format(wlCMD, Me.OwnerKey.Id, Me.Visible)


        Dim wlConnection As New OleDb.OleDbConnection(clsGeneral.ConnectionString())

        Dim wlCommand As New OleDb.OleDbCommand(wlCMD, wlConnection)
        ' If(Me.Name, "") sends an empty string in place of Nothing, so the parameter always has a
        ' value.
        wlCommand.Parameters.AddWithValue("?", If(Me.Name, ""))

        Try
            wlConnection.Open()
            wlCommand.CommandType = System.Data.CommandType.Text
            wlCommand.ExecuteNonQuery()
            wlCommand.Dispose()

            wlConnection.Close()
            wlConnection.Dispose()
            wlConnection = Nothing

        Catch ex As Exception

            wlCommand.Dispose()

            If wlConnection.State() = ConnectionState.Open Then

                wlConnection.Close()

            End If

            wlConnection.Dispose()
            wlConnection = Nothing

            Throw New Exception(Me.GetType().ToString() & ".Save: " & ex.Message(), ex)

        End Try

    End Sub

    Public Sub Update()

        Dim wlCMD As String

        wlCMD = wpUpdateCmd
        ' Here {0} is Visible and {1} is the key, while the only ? parameter is Name, which is
        ' added next.
        wlCMD = String.Format(wlCMD, wpVisible, wpOwnerKey.Id)

        Dim wlConnection As New OleDb.OleDbConnection(clsGeneral.ConnectionString())

        Dim wlCommand As New OleDb.OleDbCommand(wlCMD, wlConnection)
        wlCommand.Parameters.AddWithValue("?", If(Me.Name, ""))

        Try
            wlConnection.Open()
            wlCommand.CommandType = System.Data.CommandType.Text
            wlCommand.ExecuteNonQuery()
            wlCommand.Dispose()

            wlConnection.Close()
            wlConnection.Dispose()
            wlConnection = Nothing

        Catch ex As Exception

            wlCommand.Dispose()

            If wlConnection.State() = ConnectionState.Open Then

                wlConnection.Close()

            End If

            wlConnection.Dispose()
            wlConnection = Nothing

            Throw New Exception(Me.GetType().ToString() & ".Update: " & ex.Message(), ex)

        End Try

    End Sub

    ''' <summary>
    ''' Deletes the appointments first and then the owner row, so no appointment rows are left keyed
    ''' to a removed owner.
    ''' </summary>
    Public Sub Delete()

        Dim wlTranCMD As New System.Data.OleDb.OleDbCommand
        Dim wlCMD, wlDeleteCMD As String

        wlCMD = wpDeleteCmd
        wlDeleteCMD = wpDeleteAppointments
        wlCMD = String.Format(wlCMD, Me.OwnerKey.Id)
        wlDeleteCMD = String.Format(wlDeleteCMD, Me.OwnerKey.Id)

        Dim wlConnection As New OleDb.OleDbConnection(clsGeneral.ConnectionString())
        ' The connection is opened before the Try, so a failure to connect is raised directly,
        ' without the method-name prefix or the rollback.
        wlConnection.Open()
        Dim wlTran As System.Data.OleDb.OleDbTransaction = wlConnection.BeginTransaction()

        Try

            wlTranCMD = New OleDb.OleDbCommand(wlDeleteCMD, wlConnection)
            wlTranCMD.Transaction = wlTran
            wlTranCMD.CommandType = System.Data.CommandType.Text

            wlTranCMD.ExecuteNonQuery()

            wlTranCMD = New OleDb.OleDbCommand(wlCMD, wlConnection)
            wlTranCMD.Transaction = wlTran
            wlTranCMD.CommandType = System.Data.CommandType.Text

            wlTranCMD.ExecuteNonQuery()


            wlTran.Commit()
            wlTranCMD.Dispose()
            wlConnection.Close()
            wlConnection.Dispose()
            wlConnection = Nothing

        Catch ex As Exception

            ' The rollback undoes an appointment delete that already ran if the owner delete then
            ' fails, which keeps the two tables consistent.
            If wlTran IsNot Nothing Then wlTran.Rollback()
            wlTranCMD.Dispose()

            If wlConnection.State() = ConnectionState.Open Then

                wlConnection.Close()

            End If

            wlConnection.Dispose()
            wlConnection = Nothing

            Throw New Exception(Me.GetType().ToString() & ".Delete: " & ex.Message(), ex)
        End Try

    End Sub

End Class
