Imports System.Data.OleDb

''' <summary>
''' Holds one instructor's fields in memory and moves them to and from tblInstructor over an OLE DB
''' connection built from clsGeneral.ConnectionString. Load fills the fields from the database. Save
''' inserts or updates, Update rewrites the row keyed by Id, and Delete removes the instructor
''' together with the rows keyed to it. Save, Update and Delete each run their statements in one
''' transaction, so either all of them take effect or the rollback undoes them. Every failure caught
''' inside Try is rethrown wrapped with the type and method name.
''' </summary>
Public Class clsInstructor
    'Members variables
    Private wpId As UInteger
    ''' <summary>
    ''' Backing fields for the public properties. New and Dispose reset every string to empty and
    ''' wpId to 0, and Save and Update treat an empty string as "no value" when they build SQL.
    ''' </summary>
    Private wpName As String
    Private wpFatherSurname As String
    Private wpMotherSurname As String
    Private wpPrefix As String
    Private wpPostfix As String
    Private wpLogin As String
    Private wpPassword As String
    Private wpRegistrationEmail As String
    Private wpActivationCode As String
    Private wpSerialNumber As String
    Private wpLicence As String
    Private wpPasswordAdmin As String
    Private wpEmailInstructor As String

    ''' <summary>
    ''' Reads every instructor row whose OutOfUse flag is FALSE, with no filter on idInstructor, so
    ''' Load and Save see all active instructors and not only the one in wpId. The column names here
    ''' must match the names read from the reader in Load and Save.
    ''' </summary>
    Private wpSelectQry As String = " SELECT    [idInstructor]," & _
    "            [Name]," & _
    "            [FatherSurname]," & _
    "            [MotherSurname]," & _
    "            [Prefix]," & _
    "            [Postfix]," & _
    "            [Login]," & _
    "            [Password]," & _
    "            [RegistrationEmail]," & _
    "            [ActivationCode]," & _
    "            [SerialNumber]," & _
    "            [Licence]," & _
    "            [PasswordAdmin]," & _
    "            [EmailInstructor]" & _
    "  FROM      tblInstructor" & _
    "  WHERE     [OutOfUse] = FALSE "

    ''' <summary>
    ''' Placeholders {0} to {12} receive ready-made SQL literals that are already quoted or are the
    ''' word Null, so the template carries no quotes of its own. idInstructor is left out and Save
    ''' reads it back afterwards.
    ''' </summary>
    Private wpInsertQry As String = " INSERT INTO   tblInstructor" & _
    "              ( [Name]  ," & _
    "             [FatherSurname]  ," & _
    "             [MotherSurname]  ," & _
    "             [Prefix]  ," & _
    "             [Postfix]  ," & _
    "             [Login]  ," & _
    "             [Password]  ," & _
    "             [RegistrationEmail]  ," & _
    "             [ActivationCode]  ," & _
    "             [SerialNumber]  ," & _
    "             [Licence]  ," & _
    "             [PasswordAdmin]  ," & _
    "             [EmailInstructor] )  VALUES ({0}, {1}, {2}, {3}, {4}, {5}, {6}, {7}, {8}, {9}, {10}, {11}, {12}) "

    ''' <summary>
    ''' Uses the same placeholder scheme as the insert, plus {13} for the unquoted numeric id.
    ''' Because it sets OutOfUse to FALSE, an update also brings back a row that Delete had marked
    ''' out of use.
    ''' </summary>
    Private wpUpdateQry As String = " UPDATE    tblInstructor" & _
    "  SET       [Name] = {0} ," & _
    "          [FatherSurname] = {1} ," & _
    "          [MotherSurname] = {2} ," & _
    "          [Prefix] = {3} ," & _
    "          [Postfix] = {4} ," & _
    "          [Login] = {5} ," & _
    "          [Password] = {6} ," & _
    "          [RegistrationEmail] = {7} ," & _
    "          [ActivationCode] = {8} ," & _
    "          [SerialNumber] = {9} ," & _
    "          [Licence] = {10} ," & _
    "          [PasswordAdmin] = {11} ," & _
    "          [EmailInstructor] = {12} ," & _
    "          [OutOfUse] = FALSE" & _
    "  WHERE     [idInstructor] = {13} "
    ''' <summary>
    ''' Appointments and owners are keyed by OwnerKey as text, so the instructor id is wrapped in
    ''' quotes: id 12 becomes '12'. This statement and the owner delete below remove rows outright,
    ''' unlike the class and instructor statements, which only set OutOfUse.
    ''' </summary>
    Private wpDeleteAppointment As String = " DELETE FROM   tblAppointments" & _
    "  WHERE         [OwnerKey] = '{0}' "

    Private wpDeleteOwner As String = " DELETE FROM tblOwners" & _
"  WHERE       [OwnerKey] =  '{0}' "
    ''' <summary>
    ''' Classes stay in tblClass but are flagged OutOfUse for the given numeric id.
    ''' </summary>
    Private wpDeleteClass As String = " UPDATE  tblClass" & _
    "  SET     [OutOfUse] = TRUE" & _
    "  WHERE   [idInstructor] = {0} "
    ''' <summary>
    ''' After this flag is set, the select above skips the instructor because of its OutOfUse =
    ''' FALSE filter.
    ''' </summary>
    Private wpDeleteQry As String = " UPDATE    tblInstructor" & _
    "  SET       [OutOfUse] = TRUE" & _
    "  WHERE     [idInstructor] = {0} "
    ''' <summary>
    ''' Creates the owner row paired with a newly inserted instructor. OwnerKey is the instructor id
    ''' as text, Name is the full name, and Visible starts TRUE. Because {1} sits inside quotes, the
    ''' caller must double apostrophes before formatting.
    ''' </summary>
    Private wpInsertOwner As String = " INSERT INTO tblOwners ([OwnerKey], [Name], [Visible])  VALUES ('{0}', '{1}', TRUE) "
    ''' <summary>
    ''' {0} is the full name and {1} the owner key; both sit inside quotes, so Update doubles
    ''' apostrophes in the name first.
    ''' </summary>
    Private wpUpDateOwner As String = " UPDATE  tblOwners" & _
"  SET     [Name] = '{0}'" & _
"  WHERE   [OwnerKey] = '{1}' "

    ''' <summary>
    ''' Database key of the instructor. Load and Save overwrite it from what the select returns, and
    ''' Update and Delete use it as the row key and owner key.
    ''' </summary>
    Public Property Id As UInteger
        Get
            Return wpId
        End Get
        Set(ByVal value As UInteger)
            wpId = value
        End Set
    End Property

    Public Property Name As String
        Get
            Return wpName
        End Get
        Set(ByVal value As String)
            wpName = value
        End Set
    End Property

    Public Property FatherSurname As String
        Get
            Return wpFatherSurname
        End Get
        Set(ByVal value As String)
            wpFatherSurname = value
        End Set
    End Property

    Public Property MotherSurname As String
        Get
            Return wpMotherSurname
        End Get
        Set(ByVal value As String)
            wpMotherSurname = value
        End Set
    End Property

    Public Property Prefix As String
        Get
            Return wpPrefix
        End Get
        Set(ByVal value As String)
            wpPrefix = value
        End Set
    End Property

    Public Property Postfix As String
        Get
            Return wpPostfix
        End Get
        Set(ByVal value As String)
            wpPostfix = value
        End Set
    End Property

    Public Property Login As String
        Get
            Return wpLogin
        End Get
        Set(ByVal value As String)
            wpLogin = value
        End Set
    End Property

    Public Property Password As String
        Get
            Return wpPassword
        End Get
        Set(ByVal value As String)
            wpPassword = value
        End Set
    End Property

    Public Property RegistrationEmail As String
        Get
            Return wpRegistrationEmail
        End Get
        Set(ByVal value As String)
            wpRegistrationEmail = value
        End Set
    End Property

    Public Property ActivationCode As String
        Get
            Return wpActivationCode
        End Get
        Set(ByVal value As String)
            wpActivationCode = value
        End Set
    End Property

    Public Property SerialNumber As String
        Get
            Return wpSerialNumber
        End Get
        Set(ByVal value As String)
            wpSerialNumber = value
        End Set
    End Property

    Public Property Licence As String
        Get
            Return wpLicence
        End Get
        Set(ByVal value As String)
            wpLicence = value
        End Set
    End Property

    Public Property PasswordAdmin As String
        Get
            Return wpPasswordAdmin
        End Get
        Set(ByVal value As String)
            wpPasswordAdmin = value
        End Set
    End Property

    ''' <summary>
    ''' Declared without an As clause, so the property is typed Object. The setter converts whatever
    ''' is assigned to String when it stores it in wpEmailInstructor.
    ''' </summary>
    Public Property EmailInstructor
        Get
            Return wpEmailInstructor
        End Get
        Set(ByVal value)
            wpEmailInstructor = value
        End Set
    End Property

    ''' <summary>
    ''' Starts every field at an empty or zero value, so Save and Update, which test each field
    ''' against "", write Null or a blank for anything never set.
    ''' </summary>
    Public Sub New()
        'Initializes members variables
        wpId = 0
        wpName = ""
        wpFatherSurname = ""
        wpMotherSurname = ""
        wpPrefix = ""
        wpPostfix = ""
        wpLogin = ""
        wpPassword = ""
        wpRegistrationEmail = ""
        wpActivationCode = ""
        wpSerialNumber = ""
        wpLicence = ""
        wpPasswordAdmin = ""
        wpEmailInstructor = ""
    End Sub

    ''' <summary>
    ''' Does not implement the IDisposable pattern and releases no resources. It only resets the
    ''' fields to the values New gives them, and Load calls it on failure so a partly read record
    ''' does not remain in the fields.
    ''' </summary>
    Public Sub Dispose()
        'Initializes members variables
        wpId = 0
        wpName = ""
        wpFatherSurname = ""
        wpMotherSurname = ""
        wpPrefix = ""
        wpPostfix = ""
        wpLogin = ""
        wpPassword = ""
        wpRegistrationEmail = ""
        wpActivationCode = ""
        wpSerialNumber = ""
        wpLicence = ""
        wpPasswordAdmin = ""
        wpEmailInstructor = ""
    End Sub

    ''' <summary>
    ''' Runs the select and copies each row into the fields. Every row overwrites the one before it,
    ''' so afterwards the fields hold the last active instructor the reader returned. If no row
    ''' comes back, the fields keep whatever they held before the call.
    ''' </summary>
    Public Sub Load()
        'THIS IS NOT GUARANTEED TO RETURN ONLY ONE RECORD
        'Declare variables
        Dim qryCommand As OleDb.OleDbCommand
        Dim sqlConnection As System.Data.OleDb.OleDbConnection
        Dim sqlDataReader As OleDb.OleDbDataReader
        Dim strQuery As String

        strQuery = wpSelectQry

        ' No arguments are passed, so Format only returns the template text, which is valid
        ' because it contains no braces.
        strQuery = String.Format(strQuery)

        sqlConnection = New System.Data.OleDb.OleDbConnection(clsGeneral.ConnectionString)
        qryCommand = New OleDb.OleDbCommand(strQuery, sqlConnection)

        Try
            'Get the a data reader of selections 
            sqlConnection.Open()
            qryCommand.CommandType = CommandType.Text
            sqlDataReader = qryCommand.ExecuteReader()
            With sqlDataReader
                While .Read()
                    ' DBNull columns become 0 or "", so the fields never hold DBNull. IIf returns
                    ' Object and the value is converted to the field's type on assignment. IIf
                    ' evaluates both branches, but reading .Item on a DBNull column just returns
                    ' DBNull.Value.
                    wpId = IIf(IsDBNull(.Item("idInstructor")), 0, .Item("idInstructor"))
                    wpName = IIf(IsDBNull(.Item("Name")), "", .Item("Name"))
                    wpFatherSurname = IIf(IsDBNull(.Item("FatherSurname")), "", .Item("FatherSurname"))
                    wpMotherSurname = IIf(IsDBNull(.Item("MotherSurname")), "", .Item("MotherSurname"))
                    wpPrefix = IIf(IsDBNull(.Item("Prefix")), "", .Item("Prefix"))
                    wpPostfix = IIf(IsDBNull(.Item("Postfix")), "", .Item("Postfix"))
                    wpLogin = IIf(IsDBNull(.Item("Login")), "", .Item("Login"))
                    wpPassword = IIf(IsDBNull(.Item("Password")), "", .Item("Password"))
                    wpRegistrationEmail = IIf(IsDBNull(.Item("RegistrationEmail")), "", .Item("RegistrationEmail"))
                    wpActivationCode = IIf(IsDBNull(.Item("ActivationCode")), "", .Item("ActivationCode"))
                    wpSerialNumber = IIf(IsDBNull(.Item("SerialNumber")), "", .Item("SerialNumber"))
                    wpLicence = IIf(IsDBNull(.Item("Licence")), "", .Item("Licence"))
                    wpPasswordAdmin = IIf(IsDBNull(.Item("PasswordAdmin")), "", .Item("PasswordAdmin"))
                    wpEmailInstructor = IIf(IsDBNull(.Item("EmailInstructor")), "", .Item("EmailInstructor"))
                End While
                ' The reader is closed before the connection, and the connection is then disposed
                ' and cleared; none of this runs if a read throws, which is why the Catch repeats
                ' the cleanup.
                .Close()
            End With
            sqlConnection.Close()
            sqlConnection.Dispose()
            sqlConnection = Nothing

        Catch ex As Exception
            'Clean up members
            Dispose()

            'Clean up the data reader.
            sqlDataReader = Nothing

            'Clean up connection open case of error
            qryCommand.Dispose()
            ' A failure can come before or after Open succeeds, so the connection is closed only
            ' when its state is Open; Dispose runs in both cases.
            If sqlConnection.State = ConnectionState.Open Then
                sqlConnection.Close()
            End If
            sqlConnection.Dispose()
            sqlConnection = Nothing

            'throws the exception to the web page
            Throw New Exception(Me.GetType.ToString & ".Load: " & ex.Message, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Chooses between insert and update by whether the active-instructor select returns any row,
    ''' then writes inside one transaction. The insert path also reads back an id and creates the
    ''' matching tblOwners row. The update path does not touch tblOwners.
    ''' </summary>
    Public Sub Save()
        Dim qryCommand As OleDb.OleDbCommand = Nothing
        Dim sqlConnection As System.Data.OleDb.OleDbConnection
        Dim sqlDataReader As OleDb.OleDbDataReader
        Dim strQuery As String
        Dim idExist As Boolean = False

        'Get connection to the database
        sqlConnection = New System.Data.OleDb.OleDbConnection(clsGeneral.ConnectionString)
        ' The connection and transaction are opened before Try, so a failure here propagates
        ' unwrapped and skips the rollback and cleanup in the Catch.
        sqlConnection.Open()
        Dim sqlTransaction As OleDb.OleDbTransaction = sqlConnection.BeginTransaction

        Try
            'GET AN INSTRUCTOR IF EXISTS
            strQuery = wpSelectQry

            qryCommand = New OleDb.OleDbCommand(strQuery, sqlConnection)
            ' Each command on this connection is enlisted in the transaction, because OLE DB
            ' refuses to run a command on a connection with a pending transaction unless the
            ' command carries that transaction.
            qryCommand.Transaction = sqlTransaction
            qryCommand.CommandType = CommandType.Text

            ' Any returned row sets idExist. wpId ends as the id of the last row read, and that id
            ' then fills {13} in the update.
            sqlDataReader = qryCommand.ExecuteReader()
            With sqlDataReader
                While .Read()
                    'IF THERE IS AT LEAST ONE RECORD THEN THE ID EXISTS
                    idExist = True
                    wpId = .Item("idInstructor")
                End While
                .Close()
            End With

            ' On insert, each value becomes a quoted literal with its apostrophes doubled, or Null
            ' when empty; for example, wpName "O'Neil" becomes 'O''Neil'. MotherSurname, Prefix
            ' and Postfix differ: an empty value is stored as a single space ' ' instead of Null.
            If idExist = False Then
                'INSERT INSTRUCTOR
                strQuery = wpInsertQry
                strQuery = String.Format(strQuery, _
                IIf(wpName = "", "Null", "'" & Replace(wpName, "'", "''") & "'"), _
                IIf(wpFatherSurname = "", "Null", "'" & Replace(wpFatherSurname, "'", "''") & "'"), _
                 IIf(wpMotherSurname = "", "' '", "'" & Replace(wpMotherSurname, "'", "''") & "'"), _
                  IIf(wpPrefix = "", "' '", "'" & Replace(wpPrefix, "'", "''") & "'"), _
                   IIf(wpPostfix = "", "' '", "'" & Replace(wpPostfix, "'", "''") & "'"), _
                    IIf(wpLogin = "", "Null", "'" & Replace(wpLogin, "'", "''") & "'"), _
                     IIf(wpPassword = "", "Null", "'" & Replace(wpPassword, "'", "''") & "'"), _
                      IIf(wpRegistrationEmail = "", "Null", "'" & Replace(wpRegistrationEmail, "'", "''") & "'"), _
                      IIf(wpActivationCode = "", "Null", "'" & Replace(wpActivationCode, "'", "''") & "'"), _
                           IIf(wpSerialNumber = "", "Null", "'" & Replace(wpSerialNumber, "'", "''") & "'"), _
                            IIf(wpLicence = "", "Null", "'" & Replace(wpLicence, "'", "''") & "'"), _
                             IIf(wpPasswordAdmin = "", "Null", "'" & Replace(wpPasswordAdmin, "'", "''") & "'"), _
                              IIf(wpEmailInstructor = "", "Null", "'" & Replace(wpEmailInstructor, "'", "''") & "'"))

                qryCommand = New OleDb.OleDbCommand(strQuery, sqlConnection)
                qryCommand.Transaction = sqlTransaction
                qryCommand.CommandType = CommandType.Text
                qryCommand.ExecuteNonQuery()

                ' Reads the active instructors again to learn the id the database assigned. The
                ' reader runs inside the same transaction, so it sees the uncommitted new row, and
                ' wpId takes the id of the last row returned.
                strQuery = wpSelectQry

                qryCommand = New OleDb.OleDbCommand(strQuery, sqlConnection)
                qryCommand.Transaction = sqlTransaction
                qryCommand.CommandType = CommandType.Text

                sqlDataReader = qryCommand.ExecuteReader()
                With sqlDataReader
                    While .Read()
                        wpId = .Item("idInstructor")
                    End While
                    .Close()
                End With

                ' For example, wpId 7 with the names Ana, Ruiz and Paz gives VALUES ('7', 'Ana
                ' Ruiz Paz', TRUE). Apostrophes are doubled across the whole joined name, and
                ' empty name parts still leave their separating spaces.
                strQuery = wpInsertOwner
                strQuery = String.Format(strQuery, wpId, Replace(wpName & " " & wpFatherSurname & " " & wpMotherSurname, "'", "''"))

                qryCommand = New OleDb.OleDbCommand(strQuery, sqlConnection)
                qryCommand.Transaction = sqlTransaction
                qryCommand.CommandType = CommandType.Text
                qryCommand.ExecuteNonQuery()
            Else
                'UPDATE INSTRUCTOR
                strQuery = wpUpdateQry
                ' Here all thirteen values turn empty into Null, including the three that the
                ' insert stores as ' '. wpId fills {13} without quotes.
                strQuery = String.Format(strQuery, _
                           IIf(wpName = "", "Null", "'" & Replace(wpName, "'", "''") & "'"), _
                                                     IIf(wpFatherSurname = "", "Null", "'" & Replace(wpFatherSurname, "'", "''") & "'"), _
                                                      IIf(wpMotherSurname = "", "Null", "'" & Replace(wpMotherSurname, "'", "''") & "'"), _
                                                       IIf(wpPrefix = "", "Null", "'" & Replace(wpPrefix, "'", "''") & "'"), _
                                                        IIf(wpPostfix = "", "Null", "'" & Replace(wpPostfix, "'", "''") & "'"), _
                                                         IIf(wpLogin = "", "Null", "'" & Replace(wpLogin, "'", "''") & "'"), _
                                                          IIf(wpPassword = "", "Null", "'" & Replace(wpPassword, "'", "''") & "'"), _
                                                           IIf(wpRegistrationEmail = "", "Null", "'" & Replace(wpRegistrationEmail, "'", "''") & "'"), _
                                                            IIf(wpActivationCode = "", "Null", "'" & Replace(wpActivationCode, "'", "''") & "'"), _
                                                             IIf(wpSerialNumber = "", "Null", "'" & Replace(wpSerialNumber, "'", "''") & "'"), _
                                                              IIf(wpLicence = "", "Null", "'" & Replace(wpLicence, "'", "''") & "'"), _
                                                               IIf(wpPasswordAdmin = "", "Null", "'" & Replace(wpPasswordAdmin, "'", "''") & "'"), _
                                                                IIf(wpEmailInstructor = "", "Null", "'" & Replace(wpEmailInstructor, "'", "''") & "'"), _
                                                                 wpId)


                qryCommand = New OleDb.OleDbCommand(strQuery, sqlConnection)
                qryCommand.Transaction = sqlTransaction
                qryCommand.CommandType = CommandType.Text
                qryCommand.ExecuteNonQuery()
            End If

            ' The commit comes only after every statement has succeeded. On any exception before
            ' this point the Catch rolls back, so an inserted instructor is never kept without its
            ' owner row.
            sqlTransaction.Commit()

            'clean up
            qryCommand.Dispose()
            sqlConnection.Close()
            sqlConnection.Dispose()
            sqlConnection = Nothing

        Catch ex As Exception
            'RollBack this entire transaction if there's an error
            If sqlTransaction IsNot Nothing Then sqlTransaction.Rollback()

            'clean up
            If qryCommand IsNot Nothing Then qryCommand.Dispose()
            If sqlConnection.State = ConnectionState.Open Then
                sqlConnection.Close()
            End If
            sqlConnection.Dispose()
            sqlConnection = Nothing

            'throws the exception to the web page
            Throw New Exception(Me.GetType.ToString & ".Save: " & ex.Message, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Rewrites the instructor row for wpId and renames its tblOwners row in one transaction. It
    ''' does not check that the row exists: if wpId matches nothing, both statements affect zero
    ''' rows and the commit still succeeds.
    ''' </summary>
    Public Sub Update()
        'Declare variables
        Dim qryCommand As OleDb.OleDbCommand = Nothing
        Dim sqlConnection As System.Data.OleDb.OleDbConnection
        Dim strQuery As String

        'Get connection to the database
        sqlConnection = New System.Data.OleDb.OleDbConnection(clsGeneral.ConnectionString)
        sqlConnection.Open()
        Dim sqlTransaction As OleDb.OleDbTransaction = sqlConnection.BeginTransaction

        Try

            strQuery = wpUpdateQry
            strQuery = String.Format(strQuery, _
                       IIf(wpName = "", "Null", "'" & Replace(wpName, "'", "''") & "'"), _
                                                 IIf(wpFatherSurname = "", "Null", "'" & Replace(wpFatherSurname, "'", "''") & "'"), _
                  IIf(wpMotherSurname = "", "Null", "'" & Replace(wpMotherSurname, "'", "''") & "'"), _
                   IIf(wpPrefix = "", "Null", "'" & Replace(wpPrefix, "'", "''") & "'"), _
                    IIf(wpPostfix = "", "Null", "'" & Replace(wpPostfix, "'", "''") & "'"), _
                     IIf(wpLogin = "", "Null", "'" & Replace(wpLogin, "'", "''") & "'"), _
                      IIf(wpPassword = "", "Null", "'" & Replace(wpPassword, "'", "''") & "'"), _
                       IIf(wpRegistrationEmail = "", "Null", "'" & Replace(wpRegistrationEmail, "'", "''") & "'"), _
                        IIf(wpActivationCode = "", "Null", "'" & Replace(wpActivationCode, "'", "''") & "'"), _
                         IIf(wpSerialNumber = "", "Null", "'" & Replace(wpSerialNumber, "'", "''") & "'"), _
                          IIf(wpLicence = "", "Null", "'" & Replace(wpLicence, "'", "''") & "'"), _
                           IIf(wpPasswordAdmin = "", "Null", "'" & Replace(wpPasswordAdmin, "'", "''") & "'"), _
                            IIf(wpEmailInstructor = "", "Null", "'" & Replace(wpEmailInstructor, "'", "''") & "'"), _
                             wpId.ToString())



            qryCommand = New OleDb.OleDbCommand(strQuery, sqlConnection)
            qryCommand.Transaction = sqlTransaction
            qryCommand.CommandType = CommandType.Text
            qryCommand.ExecuteNonQuery()

            ' The owner name is rebuilt from the three name parts the same way Save's insert
            ' builds it, and wpId is used as the text key, so the owner name follows any change to
            ' the instructor's name.
            strQuery = wpUpDateOwner
            strQuery = String.Format(strQuery, Replace(wpName & " " & wpFatherSurname & " " & wpMotherSurname, "'", "''"), wpId)

            qryCommand = New OleDb.OleDbCommand(strQuery, sqlConnection)
            qryCommand.Transaction = sqlTransaction
            qryCommand.CommandType = CommandType.Text
            qryCommand.ExecuteNonQuery()

            ' Both statements become visible together here. A failure in either one sends control
            ' to the Catch, which rolls both back.
            sqlTransaction.Commit()

            'clean up
            qryCommand.Dispose()
            sqlConnection.Close()
            sqlConnection.Dispose()
            sqlConnection = Nothing

        Catch ex As Exception
            'RollBack this entire transaction if there's an error
            If sqlTransaction IsNot Nothing Then sqlTransaction.Rollback()

            'clean up
            If qryCommand IsNot Nothing Then qryCommand.Dispose()
            If sqlConnection.State = ConnectionState.Open Then
                sqlConnection.Close()
            End If
            sqlConnection.Dispose()
            sqlConnection = Nothing

            'throws the exception to the web page
            Throw New Exception(Me.GetType.ToString & ".Update: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Removes an instructor by wpId in a fixed order inside one transaction: appointments, then
    ''' the owner row, then classes, then the instructor. Appointments and the owner row are deleted
    ''' outright, while classes and the instructor are only flagged OutOfUse. Update can bring the
    ''' instructor row back by resetting its flag, but the classes stay flagged.
    ''' </summary>
    Public Sub Delete()
        Dim qryCommand As New OleDb.OleDbCommand
        Dim sqlConnection As OleDb.OleDbConnection
        Dim logicalDeleteQry As String
        Dim logicalDeleteApp As String
        Dim logicalDeleteOwner As String
        Dim logicalDeleteClass As String

        logicalDeleteApp = wpDeleteAppointment
        logicalDeleteClass = wpDeleteClass
        logicalDeleteOwner = wpDeleteOwner
        logicalDeleteQry = wpDeleteQry

        ' All four statements take the same wpId. With wpId 0, the value after New, they target
        ' owner key '0' and id 0.
        logicalDeleteApp = String.Format(logicalDeleteApp, wpId)
        logicalDeleteOwner = String.Format(logicalDeleteOwner, wpId)
        logicalDeleteClass = String.Format(logicalDeleteClass, wpId)
        logicalDeleteQry = String.Format(logicalDeleteQry, wpId)

        sqlConnection = New System.Data.OleDb.OleDbConnection(clsGeneral.ConnectionString)
        sqlConnection.Open()
        Dim sqlTransaction As OleDb.OleDbTransaction = sqlConnection.BeginTransaction

        Try

            'delete all appointments
            qryCommand = New OleDb.OleDbCommand(logicalDeleteApp, sqlConnection)
            qryCommand.Transaction = sqlTransaction
            qryCommand.CommandType = CommandType.Text
            qryCommand.ExecuteNonQuery()

            qryCommand = New OleDb.OleDbCommand(logicalDeleteOwner, sqlConnection)
            qryCommand.Transaction = sqlTransaction
            qryCommand.CommandType = CommandType.Text
            qryCommand.ExecuteNonQuery()

            'logical delete all classes
            qryCommand = New OleDb.OleDbCommand(logicalDeleteClass, sqlConnection)
            qryCommand.Transaction = sqlTransaction
            qryCommand.CommandType = CommandType.Text
            qryCommand.ExecuteNonQuery()

            'logical delete the instructor
            qryCommand = New OleDb.OleDbCommand(logicalDeleteQry, sqlConnection)
            qryCommand.Transaction = sqlTransaction
            qryCommand.CommandType = CommandType.Text
            qryCommand.ExecuteNonQuery()

            ' No deletion becomes visible before this commit. A failure in any of the four
            ' statements rolls all of them back in the Catch.
            sqlTransaction.Commit()

            'clean up
            qryCommand.Dispose()
            sqlConnection.Close()
            sqlConnection.Dispose()
            sqlConnection = Nothing

        Catch ex As Exception
            'RollBack this entire transaction if there's an error
            If sqlTransaction IsNot Nothing Then sqlTransaction.Rollback()

            'clean up
            qryCommand.Dispose()
            ' qryCommand was created at declaration, so it is never Nothing here and is disposed
            ' without a check; the connection is closed only if it is still open.
            If sqlConnection.State = ConnectionState.Open Then
                sqlConnection.Close()
            End If
            sqlConnection.Dispose()
            sqlConnection = Nothing

            'throws the exception to the web page
            Throw New Exception(Me.GetType.ToString & ".Delete: " & ex.Message, ex)
        End Try
    End Sub
End Class
