''' <summary>
''' Reads and writes employee rows in ofMitarbeiter, keyed by IDNR. The single-field readers hand
''' parameterised commands to FirstRow and turn any exception into Nothing, while SetFeld writes any
''' named column and lets errors propagate. MitarbeiterFarbe builds on MitarbeiterFeld to read a
''' stored ARGB colour, falling back to a palette picked from the number. Both MitarbeiterAnlegen
''' overloads first look for an existing row, by username or by name, and only insert when none is
''' found.
''' </summary>
Public Module ModuleMitarbeiter
    ''' <summary>
    ''' Looks the employee up by key through IntraSellContext rather than SQL; an unknown number
    ''' gives Nothing.
    ''' </summary>
    Function MitarbeiterNameEF(MitarbeiterNr As Integer) As String
        Dim ma As IntraSell_EF.Mitarbeiter

        ma = IntraSellContext.Mitarbeiter.Find(MitarbeiterNr)
        If Not ma Is Nothing Then
            Return ma.Name
        Else
            Return Nothing
        End If
    End Function
    Function MitarbeiterName(MitarbeiterNr As Integer) As String
        ' Any failure, database errors included, is swallowed, so a caller sees Nothing both for a
        ' missing employee and for an error; the two readers below follow the same pattern for
        ' Username and Position.
        Try
            Dim sql = "select Name from ofMitarbeiter where IDNR = @MitarbeiterNr"
            Dim cmd = New MySql.Data.MySqlClient.MySqlCommand(sql)
            cmd.Parameters.AddWithValue("MitarbeiterNr", MitarbeiterNr)
            Return FirstRow(cmd)
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Function MitarbeiterUsername(MitarbeiterNr As Integer) As String
        Try
            Dim sql = "select Username from ofMitarbeiter where IDNR = @MitarbeiterNr"
            Dim cmd = New MySql.Data.MySqlClient.MySqlCommand(sql)
            cmd.Parameters.AddWithValue("MitarbeiterNr", MitarbeiterNr)
            Return FirstRow(cmd)
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Function MitarbeiterPosition(MitarbeiterNr As Integer) As String
        Try
            Dim sql = "select Position from ofMitarbeiter where IDNR = @MitarbeiterNr"
            Dim cmd = New MySql.Data.MySqlClient.MySqlCommand(sql)
            cmd.Parameters.AddWithValue("MitarbeiterNr", MitarbeiterNr)
            Return FirstRow(cmd)
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Function MitarbeiterFeld(MitarbeiterNr As Integer, feld As String) As String
        Try
            ' A column name cannot be a parameter, so it is placed between backticks with each
            ' backtick doubled, keeping a name like a`b one quoted identifier; an unknown column
            ' throws and ends in Nothing.
            Using cmd = New MySql.Data.MySqlClient.MySqlCommand("select `" & Replace(feld, "`", "``") & "` from ofMitarbeiter where IDNR = @MitarbeiterNr")
                cmd.Parameters.AddWithValue("MitarbeiterNr", MitarbeiterNr)
                Return FirstRow(cmd)
            End Using
        Catch ex As Exception
        End Try
        Return Nothing
    End Function
    Sub SetFeld(MitarbeiterNr As Integer, feld As String, value As String)
        ' Same backtick quoting as MitarbeiterFeld; there is no Try here, so whatever RunSQL
        ' throws reaches the caller.
        Using cmd = New MySql.Data.MySqlClient.MySqlCommand("update ofMitarbeiter set `" & Replace(feld, "`", "``") & "`=@Value where IDNR = @MitarbeiterNr")
            cmd.Parameters.AddWithValue("Value", value)
            cmd.Parameters.AddWithValue("MitarbeiterNr", MitarbeiterNr)
            RunSQL(cmd)
        End Using
    End Sub

    Sub MitarbeiterFarbeSetzen(MitarbeiterNr As Integer, farbe As Color)
        ' Stored as the signed ARGB integer in decimal text, e.g. opaque white becomes -1, which
        ' MitarbeiterFarbe parses back with CInt.
        SetFeld(MitarbeiterNr, "Style", farbe.ToArgb.ToString)
    End Sub
    Function MitarbeiterFarbe(MitarbeiterNr As Integer) As Color
        Try
            Dim stringColor = MitarbeiterFeld(MitarbeiterNr, "Style")
            ' Text that is not an integer makes CInt throw, and the empty Catch then falls through
            ' to the palette.
            If Not IsDBNull(stringColor) AndAlso Not stringColor Is Nothing Then
                Return Color.FromArgb(CInt(stringColor))
            End If
        Catch ex As Exception
        End Try
        ' Palette fallback chosen by the remainder, e.g. 47 Mod 20 = 7 gives Blue; a negative
        ' number gives a negative remainder such as -3, no case matches and the default Color is
        ' returned.
        Select Case MitarbeiterNr Mod 20
            Case 0
                Return Color.AliceBlue
            Case 1
                Return Color.LightCyan
            Case 2
                Return Color.LightSteelBlue
            Case 3
                Return Color.Azure
            Case 4
                Return Color.Beige
            Case 5
                Return Color.LightBlue
            Case 6
                Return Color.BlanchedAlmond
            Case 7
                Return Color.Blue
            Case 8
                Return Color.BlueViolet
            Case 9
                Return Color.BurlyWood
            Case 10
                Return Color.CadetBlue
            Case 11
                Return Color.Chartreuse
            Case 12
                Return Color.Chocolate
            Case 13
                Return Color.Coral
            Case 14
                Return Color.CornflowerBlue
            Case 15
                Return Color.Cornsilk
            Case 16
                Return Color.Crimson
            Case 17
                Return Color.Cyan
            Case 18
                Return Color.LightGreen
            Case 19
                Return Color.Fuchsia
            Case 99
                Return Color.Orange
        End Select
        Return Nothing
    End Function
    ''' <summary>
    ''' Without a declared return type this returns Object: the existing IDNR if the username is
    ''' taken, otherwise the affected-row count of the insert, 1, or 0 when INSERT IGNORE skips a
    ''' duplicate key.
    ''' </summary>
    Function MitarbeiterAnlegen(IDNR As Integer, Position As String, Name As String, Username As String, Passwort As String)
        Dim sql = "select IDNR from ofMitarbeiter 
                   where Username=@Username"

        Dim cmd As MySql.Data.MySqlClient.MySqlCommand = New MySql.Data.MySqlClient.MySqlCommand(sql, CurrentDB)
        cmd.Parameters.AddWithValue("Username", Username)
        Dim vorhandenIDNR = FirstRow(cmd)

        ' Nothing from FirstRow is taken to mean no row has this username; the caller-supplied
        ' IDNR is then inserted as is.
        If vorhandenIDNR Is Nothing Then
            Dim sql2 = "Insert IGNORE into ofMitarbeiter (IDNR, Position, Name, Username, Passwort) 
                    Values (@IDNR, @Position, @Name, @Username, @Passwort)"
            Dim cmd2 As MySql.Data.MySqlClient.MySqlCommand = New MySql.Data.MySqlClient.MySqlCommand(sql2, CurrentDB)
            cmd2.Parameters.AddWithValue("IDNR", IDNR)
            cmd2.Parameters.AddWithValue("Position", Position)
            cmd2.Parameters.AddWithValue("Name", Name)
            cmd2.Parameters.AddWithValue("Username", Username)
            cmd2.Parameters.AddWithValue("Passwort", Passwort)
            Return cmd2.ExecuteNonQuery()
        Else
            Return vorhandenIDNR
        End If
    End Function

    ''' <summary>
    ''' Matches on name instead of username, draws a fresh IDNR from NextId and stores the name as
    ''' username too; returns the new or the existing IDNR.
    ''' </summary>
    Public Function MitarbeiterAnlegen(position As String, name As String, email As String) As Integer
        Dim sql = "select IDNR from ofMitarbeiter 
                   where name=@name"

        Dim cmd As MySql.Data.MySqlClient.MySqlCommand = New MySql.Data.MySqlClient.MySqlCommand(sql, CurrentDB)
        cmd.Parameters.AddWithValue("Name", name)
        Dim vorhandenIDNR = FirstRow(cmd)

        If vorhandenIDNR Is Nothing Then
            Dim newId = NextId("ofMitarbeiter", "IDNR", "", True)
            Dim sql2 = "Insert IGNORE into ofMitarbeiter (IDNR, Position, Name, Email, Username) 
                    Values (@IDNR, @Position, @Name, @Email, @Username)"
            Dim cmd2 As MySql.Data.MySqlClient.MySqlCommand = New MySql.Data.MySqlClient.MySqlCommand(sql2, CurrentDB)
            cmd2.Parameters.AddWithValue("IDNR", newId)
            cmd2.Parameters.AddWithValue("Position", position)
            cmd2.Parameters.AddWithValue("Name", name)
            cmd2.Parameters.AddWithValue("Email", email)
            cmd2.Parameters.AddWithValue("Username", name)
            ' The row count is ignored, so newId is returned even if INSERT IGNORE skipped the
            ' row.
            cmd2.ExecuteNonQuery()
            Return newId
        Else
            Return vorhandenIDNR
        End If
    End Function


End Module
