' Maps one row of tblReferenceType to an object through OLE DB: Load and LoadBy copy a row into
' the fields, Save inserts a new row and returns the highest id, Update rewrites the name, and
' Delete flags the type and its active references as out of use instead of removing rows. Every
' method opens its own connection from clsGeneral.ConnectionString and closes it before returning.
' Any failure is rethrown wrapped in a new Exception whose message starts with the type and method
' name. Load, Update and Delete act on the row whose key is in Id, so Id must be set first, by the
' caller or by LoadBy. Save does not store the id it returns in Id.
Imports System.Data.OleDb

Public Class clsReferenceType

#Region "Members"

    ''' <summary>
    ''' Key of the row in tblReferenceType; zero is both the initial value and the value Dispose
    ''' resets it to.
    ''' </summary>
    Private wpId As UInteger = 0
    Private wpReferenceTypeName As String = ""
    ''' <summary>
    ''' Mirrors the OutOfUse column; Delete sets the column in the database but leaves this field
    ''' unchanged.
    ''' </summary>
    Private wpOutOfUse As Boolean = False

#End Region

#Region "Properties"

    Public Property Id() As UInteger
        Get
            Return wpId
        End Get
        Set(ByVal value As UInteger)
            wpId = value
        End Set
    End Property

    Public Property ReferenceTypeName() As String
        Get
            Return wpReferenceTypeName
        End Get
        Set(ByVal value As String)
            wpReferenceTypeName = value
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

#End Region

#Region "SQL statement strings"

    ''' <summary>
    ''' Only the name is inserted, so the id and the OutOfUse value come from the database. The ? is
    ''' a positional OLE DB parameter, filled by the single parameter that Save adds.
    ''' </summary>
    Private wpInsertQry As String = " INSERT INTO tblReferenceType " & _
                                    " ([ReferenceTypeName]) " & _
                                    " VALUES " & _
                                    "(?) "


    ''' <summary>
    ''' Soft delete: the row stays in the table and is only flagged. String.Format puts the id into
    ''' {0}.
    ''' </summary>
    Private wpDeleteQry As String = " UPDATE    tblReferenceType " & _
                                    " SET       [OutOfUse] = TRUE " & _
                                    " WHERE     [idReferenceType] = {0} "

    ''' <summary>
    ''' Uses two placeholder styles: String.Format replaces {0} with the id text before execution,
    ''' while ? stays as a positional OLE DB parameter for the name.
    ''' </summary>
    Private wpUpdateQry As String = " UPDATE    tblReferenceType " & _
                                    " SET       [ReferenceTypeName] = ? " & _
                                    " WHERE     [idReferenceType] = {0} "

    ''' <summary>
    ''' Rows already flagged out of use are not returned, so Load leaves the fields unchanged for
    ''' them.
    ''' </summary>
    Private wpSelectQry As String = " SELECT        [idReferenceType] ," & _
                                    "              [ReferenceTypeName] ," & _
                                    "              [OutOfUse] " & _
                                    " FROM          tblReferenceType " & _
                                    " WHERE         [idReferenceType] = {0} " & _
                                    " AND           [OutOfUse] = FALSE "

    ''' <summary>
    ''' {0} receives a whole WHERE condition built by the caller, such as " 1 = 1  AND
    ''' ReferenceTypeName = ?" from LoadBy.
    ''' </summary>
    Private wpSelectBy As String = " SELECT     [idReferenceType]  ,         " & _
                                    " [ReferenceTypeName]  ,         " & _
                                    " [OutOfUse] " & _
                                    " FROM       tblReferenceType " & _
                                    " WHERE      {0} "

    ''' <summary>
    ''' Returns the largest id in the table, which Save takes as the id of the row it has just
    ''' inserted.
    ''' </summary>
    Private wpSelectMax As String = " SELECT MAX(RT.[idReferenceType]) As [idReferenceType] " & _
                                    " FROM   tblReferenceType As RT "

    ''' <summary>
    ''' Flags every still-active reference of one type as out of use. The subquery joins
    ''' tblReference to tblReferenceType, so only references whose idReferenceType equals {0} are
    ''' selected.
    ''' </summary>
    Private wpDeleteReference As String = " UPDATE tblReference  " & _
                                            " As R " & _
                                            " SET    R.[OutOfUse] = True " & _
                                            " WHERE  R.[idReference] IN " & _
                                                    " (  " & _
                                                    "             SELECT     R2.[idReference] " & _
                                                    "             FROM       tblReference As R2 " & _
                                                    "             INNER JOIN tblReferenceType As RT " & _
                                                    "             ON         RT.[idReferenceType] = R2.[idReferenceType] " & _
                                                    "             WHERE      R2.[OutOfUse] = False " & _
                                                    "             AND        RT.[idReferenceType] = {0} " & _
                                                    "  ) "

#End Region

#Region "Public methods"

    ''' <summary>
    ''' Resets the fields to their defaults without touching the database; it releases nothing else.
    ''' Load calls it on failure so that a partial read is not left in the object.
    ''' </summary>
    Public Sub Dispose()

        wpId = 0
        ReferenceTypeName = ""
        wpOutOfUse = False

    End Sub

    ''' <summary>
    ''' Reads the active row whose key is Id and copies its name and flag; Id itself is not changed.
    ''' If no active row matches, the loop body never runs and the fields keep their previous
    ''' values.
    ''' </summary>
    Public Sub Load()

        Dim strQuery As String = wpSelectQry

        ' For example, Id 7 gives "WHERE [idReferenceType] = 7".
        strQuery = String.Format(strQuery, _
                                    wpId.ToString())

        Dim dbconnection As New OleDbConnection(clsGeneral.ConnectionString)
        Dim dbcommand As New OleDbCommand(strQuery, dbconnection)
        Dim objDr As OleDbDataReader = Nothing

        Try
            dbconnection.Open()
            dbcommand.CommandType = CommandType.Text
            objDr = dbcommand.ExecuteReader()

            With objDr

                ' If several rows came back, the values of the last row read would remain.
                While .Read()

                    ' IIf evaluates both branches, but the DBNull test still selects "" for a null
                    ' column before the assignment.
                    wpReferenceTypeName = IIf(IsDBNull(!ReferenceTypeName), "", !ReferenceTypeName)
                    wpOutOfUse = IIf(IsDBNull(!OutOfUse), False, !OutOfUse)

                End While

                .Close()

            End With
            dbconnection.Close()
            dbconnection.Dispose()
            dbconnection = Nothing

        Catch oExcept As Exception

            ' Clears all three fields, Id included, so the object is not left half-filled after a
            ' failed read.
            Dispose()

            objDr = Nothing
            dbcommand.Dispose()

            If dbconnection.State = ConnectionState.Open Then
                dbconnection.Close()
            End If

            dbconnection.Dispose()
            dbconnection = Nothing

            ' Passes the original exception as InnerException so callers keep the full cause.
            Throw New Exception(Me.GetType.ToString & _
                ".Load: " & oExcept.Message, oExcept)

        End Try

    End Sub

    ''' <summary>
    ''' Finds rows whose name equals the given text and copies id, name and flag into this object.
    ''' Unlike Load, this query does not filter out flagged rows, so a soft-deleted type can be
    ''' loaded. With no match the fields keep their previous values; with several matches the last
    ''' row read wins.
    ''' </summary>
    Public Sub LoadBy(ByVal prmReferenceTypeName As String)

        Dim objConn As OleDbConnection = Nothing
        Dim objcmd As OleDbCommand = Nothing
        Dim objDr As OleDbDataReader = Nothing

        ' " 1 = 1 " is always true, so each further condition can be appended starting with AND.
        Dim strSQLCondition As String = " 1 = 1 "
        Dim strSQLQuery As String = ""

        Try
            strSQLCondition += " AND " & _
                                "ReferenceTypeName" & _
                                " = ?"

            strSQLQuery = wpSelectBy
            strSQLQuery = String.Format(strSQLQuery, strSQLCondition)

            objConn = New OleDbConnection(clsGeneral.ConnectionString)
            objcmd = New OleDbCommand(strSQLQuery, objConn)
            objcmd.CommandType = CommandType.Text
            ' OLE DB binds parameters by position, not by name, so the name given here only labels
            ' the single ?.
            objcmd.Parameters.AddWithValue("@ReferenceTypeName", prmReferenceTypeName)

            objConn.Open()

            objDr = objcmd.ExecuteReader()

            With objDr
                While .Read()
                    wpId = IIf(IsDBNull(!idReferenceType), 0, !idReferenceType)
                    wpReferenceTypeName = IIf(IsDBNull(!ReferenceTypeName), "", !ReferenceTypeName)
                    wpOutOfUse = IIf(IsDBNull(!OutOfUse), False, !OutOfUse)
                End While
            End With

            objDr.Close()
            objDr = Nothing
            objcmd.Dispose()
            objcmd = Nothing

            If objConn.State = ConnectionState.Open Then
                objConn.Close()
            End If

            objConn = Nothing

        Catch oExcept As Exception

            If objDr IsNot Nothing Then objDr.Close()
            objDr = Nothing
            If objcmd IsNot Nothing Then objcmd.Dispose()
            objcmd = Nothing

            If objConn IsNot Nothing AndAlso objConn.State = ConnectionState.Open Then
                objConn.Close()
            End If

            objConn = Nothing

            Throw New Exception(Me.GetType.ToString & _
                                ".LoadBy: " & oExcept.Message, _
                                oExcept)
        End Try

    End Sub

    ''' <summary>
    ''' Inserts a row with the current name, then reads MAX(idReferenceType) on the same open
    ''' connection and returns it as the new row's id. The result is not written to Id, so a caller
    ''' that wants to Update or Delete the new row afterwards must assign it.
    ''' </summary>
    Public Function Save() As UInteger

        Dim dbconnection As OleDbConnection
        Dim dbcommand As OleDbCommand
        Dim objDr As OleDbDataReader = Nothing
        Dim intReturn As UInteger = 0

        Dim strQuery As String = wpInsertQry

        dbconnection = New OleDbConnection(clsGeneral.ConnectionString)

        dbcommand = New OleDbCommand(strQuery, dbconnection)
        ' If(x, "") turns a Nothing name into an empty string, so the parameter never carries
        ' Nothing.
        dbcommand.Parameters.AddWithValue("@ReferenceTypeName", If(wpReferenceTypeName, ""))

        Try
            dbconnection.Open()
            dbcommand.CommandType = CommandType.Text

            dbcommand.ExecuteNonQuery()
            dbcommand.Dispose()
            dbcommand = Nothing

            ' The insert command is disposed before the variable is reused for the MAX query on
            ' the same connection.
            strQuery = wpSelectMax
            dbcommand = New OleDbCommand(strQuery, dbconnection)
            dbcommand.CommandType = CommandType.Text
            objDr = dbcommand.ExecuteReader()

            With objDr
                While .Read()
                    ' The aggregate yields a single row, so this loop runs once and converts the
                    ' value to UInteger.
                    intReturn = !idReferenceType
                End While
            End With

            objDr.Close()
            objDr = Nothing
            dbcommand.Dispose()
            dbcommand = Nothing
            If dbconnection.State = ConnectionState.Open Then
                dbconnection.Close()
            End If
            dbconnection.Dispose()
            dbconnection = Nothing

            Return intReturn


        Catch oExcept As Exception

            If objDr IsNot Nothing Then objDr.Close()
            objDr = Nothing
            dbcommand.Dispose()
            dbcommand = Nothing
            If dbconnection.State = ConnectionState.Open Then
                dbconnection.Close()
            End If
            dbconnection.Dispose()
            dbconnection = Nothing

            Throw New Exception(Me.GetType().ToString() + ".Save: " + oExcept.Message, oExcept)

        End Try

    End Function

    ''' <summary>
    ''' Writes the current name to the row whose key is Id; the OutOfUse flag is not written. If no
    ''' row has that id, the statement affects nothing and raises no error.
    ''' </summary>
    Public Sub Update()

        Dim dbconnection As OleDbConnection
        Dim dbcommand As OleDbCommand

        Dim strQuery As String = wpUpdateQry

        ' Id is formatted into {0}, while the name travels through the ? parameter added below.
        strQuery = String.Format(strQuery, _
                                wpId.ToString())

        dbconnection = New OleDbConnection(clsGeneral.ConnectionString)
        dbcommand = New OleDbCommand(strQuery, dbconnection)
        dbcommand.Parameters.AddWithValue("@ReferenceTypeName", If(wpReferenceTypeName, ""))

        Try
            dbconnection.Open()
            dbcommand.CommandType = CommandType.Text
            dbcommand.ExecuteNonQuery()

            dbcommand.Dispose()
            dbconnection.Close()
            dbconnection.Dispose()
            dbconnection = Nothing

        Catch oExcept As Exception

            dbcommand.Dispose()

            If dbconnection.State = ConnectionState.Open Then
                dbconnection.Close()
            End If

            dbconnection.Dispose()
            dbconnection = Nothing

            Throw New Exception(Me.GetType().ToString() + ".Update: " + oExcept.Message, oExcept)

        End Try

    End Sub

    ''' <summary>
    ''' Soft-deletes the type in one transaction: first the active references of the type in
    ''' tblReference are flagged, then the type row itself. The commit comes only after both
    ''' statements succeed, so a failure in either one leaves both tables unchanged.
    ''' </summary>
    Public Sub Delete()

        Dim dbconnection As OleDbConnection = Nothing
        Dim dbcommand As OleDbCommand = Nothing
        Dim dbtransaction As OleDbTransaction = Nothing

        Try

            dbconnection = New OleDbConnection(clsGeneral.ConnectionString)

            dbconnection.Open()
            dbtransaction = dbconnection.BeginTransaction()

            dbcommand = New OleDbCommand( _
                                        String.Format(wpDeleteReference, wpId), _
                                        dbconnection)

            dbcommand.CommandType = CommandType.Text
            ' Each command must be enlisted explicitly, because OLE DB refuses to run a command on
            ' a connection with a pending local transaction unless the command carries that
            ' transaction.
            dbcommand.Transaction = dbtransaction
            dbcommand.ExecuteNonQuery()

            dbcommand.Dispose()

            dbcommand = New OleDbCommand( _
                                            String.Format(wpDeleteQry, wpId), _
                                            dbconnection)

            dbcommand.CommandType = CommandType.Text
            dbcommand.Transaction = dbtransaction
            dbcommand.ExecuteNonQuery()

            dbcommand.Dispose()

            dbtransaction.Commit()

            dbconnection.Close()
            dbconnection.Dispose()
            dbconnection = Nothing

        Catch oExcept As Exception

            ' dbtransaction is still Nothing if the failure happened before BeginTransaction, for
            ' example while opening the connection.
            If dbtransaction IsNot Nothing Then dbtransaction.Rollback()

            If dbcommand IsNot Nothing Then dbcommand.Dispose()

            If dbconnection IsNot Nothing AndAlso dbconnection.State = ConnectionState.Open Then
                dbconnection.Close()
            End If

            If dbconnection IsNot Nothing Then dbconnection.Dispose()
            dbconnection = Nothing

            Throw New Exception(Me.GetType().ToString() & _
                ".Delete: " & oExcept.Message, oExcept)
        End Try

    End Sub

#End Region


End Class
