''' <summary>
''' Holds one school's details in private fields exposed through plain properties, and moves them to
''' and from the tblSchool table over an OLE DB connection built from
''' GarneTo.clsGeneral.ConnectionString. Each method fills one SQL template with String.Format from
''' the fields. Load fills the fields from the row whose id equals Id and that is not marked out of
''' use. Save inserts the fields as a new row and writes the new id back into Id; Update overwrites
''' the row matching Id; Delete only marks that row out of use, so Load stops finding it. Load,
''' Update and Delete need Id set first, while Save ignores the current Id and replaces it. Each
''' method opens and closes its own connection and rethrows any failure as a new Exception whose
''' message starts with the class name and method name.
''' </summary>
Public Class clsSchool

#Region " Class clsSchool inicialization "

    ''' <summary>
    ''' Starts Id at 0 and every text field at an empty string, the same value Load stores for NULL
    ''' columns, so a fresh instance and a loaded one read alike.
    ''' </summary>
    Public Sub New()

        wpId = 0
        wpSchoolName = ""
        wpAddress = ""
        wpAddress2 = ""
        wpCity = ""
        wpState = ""
        wpPostCode = ""
        wpSlogan = ""
        wpTelephone = ""
        wpFax = ""
        wpEmail = ""
        wpWebSite = ""
        wpLogo = ""

    End Sub

    ''' <summary>
    ''' Releases no resources; it puts every field, Id included, back to the constructor's values.
    ''' Load calls it on failure, so a caller must set Id again before retrying.
    ''' </summary>
    Public Sub Dispose()

        wpId = 0
        wpSchoolName = ""
        wpAddress = ""
        wpAddress2 = ""
        wpCity = ""
        wpState = ""
        wpPostCode = ""
        wpSlogan = ""
        wpTelephone = ""
        wpFax = ""
        wpEmail = ""
        wpWebSite = ""
        wpLogo = ""

    End Sub

#End Region

#Region " Private vars "

    ''' <summary>
    ''' Key placed in the WHERE clause by Load, Update and Delete; only Save and the Id setter
    ''' change it.
    ''' </summary>
    Private wpId As UInteger
    Private wpSchoolName As String
    Private wpAddress As String
    Private wpAddress2 As String
    Private wpCity As String
    Private wpState As String
    Private wpPostCode As String
    Private wpSlogan As String
    Private wpTelephone As String
    Private wpFax As String
    Private wpEmail As String
    Private wpWebSite As String
    Private wpLogo As String

#End Region

#Region " Property "

    Public Property Id() As UInteger
        Get
            Return wpId
        End Get
        Set(ByVal value As UInteger)
            wpId = value
        End Set
    End Property

    Public Property SchoolName() As String
        Get
            Return wpSchoolName
        End Get
        Set(ByVal value As String)
            wpSchoolName = value
        End Set
    End Property

    Public Property Address() As String
        Get
            Return wpAddress
        End Get
        Set(ByVal value As String)
            wpAddress = value
        End Set
    End Property

    Public Property Address2() As String
        Get
            Return wpAddress2
        End Get
        Set(ByVal value As String)
            wpAddress2 = value
        End Set
    End Property

    Public Property City() As String
        Get
            Return wpCity
        End Get
        Set(ByVal value As String)
            wpCity = value
        End Set
    End Property

    Public Property State() As String
        Get
            Return wpState
        End Get
        Set(ByVal value As String)
            wpState = value
        End Set
    End Property

    Public Property PostCode() As String
        Get
            Return wpPostCode
        End Get
        Set(ByVal value As String)
            wpPostCode = value
        End Set
    End Property

    Public Property Slogan() As String
        Get
            Return wpSlogan
        End Get
        Set(ByVal value As String)
            wpSlogan = value
        End Set
    End Property

    Public Property Telephone() As String
        Get
            Return wpTelephone
        End Get
        Set(ByVal value As String)
            wpTelephone = value
        End Set
    End Property

    Public Property Fax() As String
        Get
            Return wpFax
        End Get
        Set(ByVal value As String)
            wpFax = value
        End Set
    End Property

    Public Property Email() As String
        Get
            Return wpEmail
        End Get
        Set(ByVal value As String)
            wpEmail = value
        End Set
    End Property

    Public Property WebSite() As String
        Get
            Return wpWebSite
        End Get
        Set(ByVal value As String)
            wpWebSite = value
        End Set
    End Property

    Public Property Logo() As String
        Get
            Return wpLogo
        End Get
        Set(ByVal value As String)
            wpLogo = value
        End Set
    End Property

#End Region

#Region " Queries "

    ''' <summary>
    ''' {0} receives wpId as unquoted decimal text; the OutOfUse = FALSE test hides rows that Delete
    ''' has marked.
    ''' </summary>
    Private wpSelectQry As String _
        = " SELECT " & _
          "   [idSchool] , " & _
          "         [SchoolName] , " & _
          "         [Address] , " & _
          "         [Address2] , " & _
          "         [City] , " & _
          "         [State] , " & _
          "         [PostCode] , " & _
          "         [Slogan] , " & _
          "         [Telephone] , " & _
          "         [Fax] , " & _
          "         [Email] , " & _
          "         [WebSite] , " & _
          "         [Logo] " & _
          " FROM " & _
          "     tblSchool " & _
          " WHERE " & _
          "    [idSchool] = {0} " & _
          " AND " & _
          "      [OutOfUse] = FALSE "

    ''' <summary>
    ''' Returns one row holding the highest idSchool; Save runs it right after its insert, inside
    ''' the same transaction, and takes that value as the new school's id.
    ''' </summary>
    Private wpSelectQryMax As String _
        = " SELECT " &
          " Max ([idSchool]) As [idSchool] " &
          " FROM " &
          "     tblSchool "

    ''' <summary>
    ''' Twelve quoted placeholders {0} to {11} follow the column order, and Save passes the fields
    ''' in that same order. idSchool is left out of the column list, so the insert supplies no id
    ''' and Save fetches it afterwards.
    ''' </summary>
    Private wpInsertQry As String _
        = " INSERT INTO " & _
          "  tblSchool " & _
          "              ([SchoolName] ," & _
          "              [Address] ," & _
          "              [Address2] ," & _
          "              [City] ," & _
          "              [State] ," & _
          "              [PostCode] ," & _
          "              [Slogan] ," & _
          "              [Telephone] ," & _
          "              [Fax] ," & _
          "              [Email] ," & _
          "              [WebSite] ," & _
          "              [Logo]) " & _
          " VALUES " & _
          "      ('{0}','{1}','{2}','{3}','{4}','{5}','{6}','{7}','{8}','{9}','{10}','{11}') "


    ''' <summary>
    ''' Marks the row instead of removing it, so the row and its id stay in the table.
    ''' </summary>
    Private wpDeleteQry As String _
        = " UPDATE " & _
          "   tblSchool " & _
          " SET " & _
          "      [OutOfUse] = TRUE " & _
          " WHERE " & _
          "    [idSchool] = {0} "

    ''' <summary>
    ''' Both values go in unquoted as numbers: {0} is the instructor id and {1} is the school id.
    ''' </summary>
    Private wpInsertInstructor_School As String = _
    " INSERT INTO tblInstructor_School " & _
    " ([idInstructor], [idSchool]) " & _
    " VALUES (" & _
    "{0}, " & _
    "{1}" & _
    ") "

    ''' <summary>
    ''' {0} to {11} use the same order as the insert and {12} is the id. There is no OutOfUse test
    ''' here, so a row marked out of use is still updated.
    ''' </summary>
    Private wpUpdateQry As String _
        = " UPDATE " & _
          "   tblSchool " & _
          " SET " & _
          "      [SchoolName] = '{0}' ,  " & _
          "        [Address] = '{1}' ,  " & _
          "        [Address2] = '{2}' ,  " & _
          "        [City] = '{3}' ,  " & _
          "        [State] = '{4}' ,  " & _
          "        [PostCode] = '{5}' ,  " & _
          "        [Slogan] = '{6}' ,  " & _
          "        [Telephone] = '{7}' ,  " & _
          "        [Fax] = '{8}' ,  " & _
          "        [Email] = '{9}' ,  " & _
          "        [WebSite] = '{10}' ,  " & _
          "        [Logo] = '{11}' " & _
          " WHERE " & _
          "    [idSchool] = {12} "


#End Region

#Region " Methods "

    ''' <summary>
    ''' If no row matches, because the id is unknown or the row is out of use, the loop never runs
    ''' and every field keeps its previous value without any error.
    ''' </summary>
    Public Sub Load()
        ' Descr : Load class vars with DB data
        '       : Selects the class data from the database

        ' Prepare select query
        Dim sSelectQry As String = wpSelectQry
        ' With wpId = 5 the clause becomes "[idSchool] = 5".
        sSelectQry = String.Format(sSelectQry, wpId.ToString)

        ' Prepare connection and command
        Dim oConnection As New OleDb.OleDbConnection(GarneTo.clsGeneral.ConnectionString)
        ' These constructors run outside the Try, so an exception thrown while building them
        ' escapes without the class-name prefix.
        Dim oCommand As New OleDb.OleDbCommand(sSelectQry, oConnection)
        Dim dr As OleDb.OleDbDataReader

        Try
            ' Open connection
            oConnection.Open()

            ' Execute reader
            oCommand.CommandType = CommandType.Text
            dr = oCommand.ExecuteReader()

            With dr
                ' Each row read overwrites all twelve text fields, turning NULL into "", so after
                ' a match no text field is Nothing. Id is never read from the row.
                Do While .Read
                    ' school Name
                    wpSchoolName = IIf(IsDBNull(.Item("SchoolName")),
                                        "", .Item("SchoolName"))
                    ' school Address
                    wpAddress = IIf(IsDBNull(.Item("Address")),
                                        "", .Item("Address"))
                    ' school Address 2
                    wpAddress2 = IIf(IsDBNull(.Item("Address2")),
                                        "", .Item("Address2"))
                    ' school City
                    wpCity = IIf(IsDBNull(.Item("City")),
                                        "", .Item("City"))
                    ' school State
                    wpState = IIf(IsDBNull(.Item("State")),
                                        "", .Item("State"))
                    ' school Post Code
                    wpPostCode = IIf(IsDBNull(.Item("PostCode")),
                                        "", .Item("PostCode"))
                    ' school Slogan
                    wpSlogan = IIf(IsDBNull(.Item("Slogan")),
                                        "", .Item("Slogan"))
                    ' school Telephone
                    wpTelephone = IIf(IsDBNull(.Item("Telephone")),
                                        "", .Item("Telephone"))
                    ' school Fax
                    wpFax = IIf(IsDBNull(.Item("Fax")),
                                        "", .Item("Fax"))
                    ' school Email
                    wpEmail = IIf(IsDBNull(.Item("Email")),
                                        "", .Item("Email"))
                    ' school WebSite
                    wpWebSite = IIf(IsDBNull(.Item("WebSite")),
                                        "", .Item("WebSite"))
                    ' school Logo
                    wpLogo = IIf(IsDBNull(.Item("Logo")),
                                        "", .Item("Logo"))

                    ' Exception: only 1 line.
                Loop

                ' Dispose objects
                .Close()
            End With

            ' Dispose objects
            oConnection.Close()
            oConnection.Dispose()
            oConnection = Nothing

        Catch ex As Exception
            ' Dispose
            Me.Dispose()
            ' Me.Dispose has already cleared all fields, so a load that fails halfway leaves an
            ' empty instance with Id 0 rather than a mix of old and new values.
            dr = Nothing
            oCommand.Dispose()
            ' Close connection
            If oConnection.State = ConnectionState.Open Then
                oConnection.Close()
            End If
            ' Dispose
            oConnection.Dispose()
            oConnection = Nothing
            ' Throw exception
            Throw New Exception(Me.GetType.ToString & ".Load: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' idInstructor defaults to 0, which means no link row is written. The insert, the id lookup
    ''' and the optional link all run in one transaction, and the commit comes only after all three
    ''' succeed.
    ''' </summary>
    Public Sub Save(Optional idInstructor As UInteger = 0UI)
        ' Descr : Saves the school into the database

        Dim oConnection As New OleDb.OleDbConnection
        ' Empty objects are created before the Try so the Catch can call Dispose and test State
        ' even when the failure comes before the real ones are built.
        Dim oCommand As New OleDb.OleDbCommand
        ' Stays Nothing until BeginTransaction succeeds; the Catch tests this before calling
        ' Rollback.
        Dim oTransaction As OleDb.OleDbTransaction = Nothing

        Try
            ' Prepare insert
            Dim sInsertQry As String = wpInsertQry
            ' Doubling single quotes keeps each value inside its quoted literal: O'Hara is sent as
            ' O''Hara.
            sInsertQry = String.Format(sInsertQry,
                                       Replace(wpSchoolName, "'", "''"),
                                       Replace(wpAddress, "'", "''"),
                                       Replace(wpAddress2, "'", "''"),
                                       Replace(wpCity, "'", "''"),
                                       Replace(wpState, "'", "''"),
                                       Replace(wpPostCode, "'", "''"),
                                       Replace(wpSlogan, "'", "''"),
                                       Replace(wpTelephone, "'", "''"),
                                       Replace(wpFax, "'", "''"),
                                       Replace(wpEmail, "'", "''"),
                                       Replace(wpWebSite, "'", "''"),
                                       Replace(wpLogo, "'", "''"))

            ' Insert new data in table
            oConnection = New OleDb.OleDbConnection(GarneTo.clsGeneral.ConnectionString)
            oCommand = New OleDb.OleDbCommand(sInsertQry, oConnection)

            ' Open connection and begin transaction
            oConnection.Open()
            ' Once a transaction is pending, OLE DB requires every command on this connection to
            ' carry it, which is why each later command gets Transaction assigned.
            oTransaction = oConnection.BeginTransaction()

            ' Execute non query
            oCommand.CommandType = CommandType.Text
            oCommand.Transaction = oTransaction
            oCommand.ExecuteNonQuery()

            ' Get Id
            sInsertQry = wpSelectQryMax

            ' A new command is built for each statement; the earlier command objects are simply
            ' replaced, not disposed.
            oCommand = New OleDb.OleDbCommand(sInsertQry, oConnection)
            oCommand.Transaction = oTransaction
            oCommand.CommandType = CommandType.Text
            ' wpId is assigned here, before the commit. If the link insert or the commit then
            ' fails, the rollback removes the row, but wpId still holds the id that was read.
            Dim dr As OleDb.OleDbDataReader = oCommand.ExecuteReader()
            With dr
                Do While .Read
                    ' school Id
                    wpId = IIf(IsDBNull(.Item("idSchool")),
                                        "", .Item("idSchool"))

                    ' Exception: only 1 line.
                Loop

                ' Dispose objects
                .Close()
            End With

            ' The reader was closed above; the connection allows only one open reader, and the
            ' next command needs the connection free.
            If Not idInstructor = 0 Then
                ' Save the instructor_school
                ' Prepare instructor_school query
                sInsertQry = wpInsertInstructor_School
                ' With idInstructor = 3 and wpId = 12 this gives VALUES (3, 12).
                sInsertQry = String.Format(sInsertQry, idInstructor, wpId)
                ' Insert new data in table
                oCommand = New OleDb.OleDbCommand(sInsertQry, oConnection)
                oCommand.CommandType = CommandType.Text
                oCommand.Transaction = oTransaction
                ' The connection was opened at the start of Save, so this branch normally does
                ' nothing.
                If oConnection.State = ConnectionState.Open Then
                Else
                    oConnection.Open()
                End If
                oCommand.ExecuteNonQuery()
            End If

            ' Commit
            oTransaction.Commit()

            ' Dispose objects
            oCommand.Dispose()
            ' Close connection
            If oConnection.State = ConnectionState.Open Then
                oConnection.Close()
            End If
            ' Dispose
            oConnection.Dispose()
            oConnection = Nothing


        Catch ex As Exception
            ' Dispose objects
            If oTransaction IsNot Nothing Then oTransaction.Rollback()
            ' The Rollback above runs only when BeginTransaction was reached. It undoes the new
            ' school row and any link row written before the failure.
            oCommand.Dispose()
            ' Close connection
            If oConnection.State = ConnectionState.Open Then
                oConnection.Close()
            End If
            ' Dispose
            oConnection.Dispose()
            oConnection = Nothing
            ' Throw exception
            Throw New Exception(Me.GetType.ToString & ".Save: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' No transaction is used. All twelve fields are written whether or not they changed, so any
    ''' property left at its constructor value overwrites the stored column with an empty string.
    ''' Load first or set every property before calling. Quotes are doubled as in Save, and wpId
    ''' fills {12}.
    ''' </summary>
    Public Sub Update()
        ' Descr : Update data in an already created school
        '       : Updates data based on wpId property value
        '       : Note: Cannot update the school identifier
        Dim sUpdateQry As String = wpUpdateQry

        ' Prepare Update
        sUpdateQry = String.Format(sUpdateQry,
                                    Replace(wpSchoolName, "'", "''"),
                                       Replace(wpAddress, "'", "''"),
                                       Replace(wpAddress2, "'", "''"),
                                       Replace(wpCity, "'", "''"),
                                       Replace(wpState, "'", "''"),
                                       Replace(wpPostCode, "'", "''"),
                                       Replace(wpSlogan, "'", "''"),
                                       Replace(wpTelephone, "'", "''"),
                                       Replace(wpFax, "'", "''"),
                                       Replace(wpEmail, "'", "''"),
                                       Replace(wpWebSite, "'", "''"),
                                       Replace(wpLogo, "'", "''"),
                                       wpId.ToString)


        'Prepare query
        Dim oConnection As New OleDb.OleDbConnection(GarneTo.clsGeneral.ConnectionString)
        Dim oCommand As New OleDb.OleDbCommand(sUpdateQry, oConnection)

        Try
            ' Open connection
            oConnection.Open()

            ' Execute non query
            oCommand.CommandType = CommandType.Text
            ' The affected-row count is discarded, so an Id that matches no row completes without
            ' any error.
            oCommand.ExecuteNonQuery()

            ' Dispose objects
            oCommand.Dispose()
            ' Close connection
            oConnection.Close()
            ' Dispose
            oConnection.Dispose()
            oConnection = Nothing

        Catch ex As Exception
            ' Dispose objects
            oCommand.Dispose()
            ' Close connection
            If oConnection.State = ConnectionState.Open Then
                oConnection.Close()
            End If
            ' Dispose
            oConnection.Dispose()
            oConnection = Nothing
            ' Throw exception
            Throw New Exception(Me.GetType.ToString & ".Update: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only sets the flag, so the row and any tblInstructor_School rows that point to it stay.
    ''' Update still reaches a marked row; only Load skips it.
    ''' </summary>
    Public Sub Delete()
        ' Descr : Sets the school OutOfUse to TRUE

        ' Prepare delete
        Dim sDeleteQry As String = wpDeleteQry
        ' wpId goes in unquoted. An instance never saved or loaded still has Id 0, so its Delete
        ' targets idSchool 0.
        sDeleteQry = String.Format(sDeleteQry, wpId.ToString)

        'Prepare query
        Dim oConnection As New OleDb.OleDbConnection(GarneTo.clsGeneral.ConnectionString)
        Dim oCommand As New OleDb.OleDbCommand(sDeleteQry, oConnection)

        Try
            ' Open connection
            oConnection.Open()

            ' Execute non query
            oCommand.CommandType = CommandType.Text
            ' As in Update, zero affected rows is not reported.
            oCommand.ExecuteNonQuery()

            ' Dispose objects
            oCommand.Dispose()
            ' Close connection
            oConnection.Close()
            ' Dispose
            oConnection.Dispose()
            oConnection = Nothing

        Catch ex As Exception
            ' Dispose objects
            oCommand.Dispose()
            ' Close connection
            If oConnection.State = ConnectionState.Open Then
                ' Close is needed only when Open succeeded; if the failure happened during Open,
                ' the connection is never open and only Dispose runs.
                oConnection.Close()
            End If
            ' Dispose
            oConnection.Dispose()
            oConnection = Nothing
            ' Throw exception
            Throw New Exception(Me.GetType.ToString & ".Delete: " & ex.Message, ex)
        End Try
    End Sub

#End Region

End Class
