Imports System

Namespace Models

    Public Class InputArgs

#Region " CTor "

        ''' <summary>
        ''' These are the defaults: every UI feature flag is on, Menu is Nothing, and
        ''' ApenasPreencheLogin and UsaNovoLogin are off. The argument constructor starts from here,
        ''' so any switch that is not passed keeps its default.
        ''' </summary>
        Public Sub New()
            _ApenasPreencheLogin = False
            _Menu = Nothing
            _IsDictionaryActive = True
            _IsNavigationActive = True
            _IsSearchActive = True
            _IsRibbonActive = True
            _IsAccordionActive = True
            _UsaNovoLogin = False
        End Sub

        ''' <summary>
        ''' Switches have the form "-key:value" and are read in array order; when the same switch
        ''' appears twice, the later value overwrites the earlier one. Prefix matching with
        ''' StartsWith is case-sensitive, so "-U:" is not recognised.
        ''' </summary>
        Public Sub New(ByVal args() As String)
            Me.New()

            If args IsNot Nothing Then
                ' This is true for any non-empty array, even when none of its entries is a
                ' recognised switch.
                _HasInputArgs = args.Any

                Dim foundArgs As Boolean = False
                For Each arg As String In args
                    If arg.StartsWith("-u:") Then
                        ' Replace removes every occurrence of the prefix, not only the leading
                        ' one, so "-u:a-u:b" yields "ab".
                        _UserName = arg.Replace("-u:", "")
                        foundArgs = True

                    ElseIf arg.StartsWith("-p:") Then
                        _Password = arg.Replace("-p:", "")
                        foundArgs = True

                    ElseIf arg.StartsWith("-login:") Then
                        ' Only the exact value "n" sets this flag; any other value, including an
                        ' empty one, clears it.
                        If arg.Replace("-login:", "").Equals("n") Then
                            _ApenasPreencheLogin = True
                        Else
                            _ApenasPreencheLogin = False
                        End If
                        foundArgs = True

                    ElseIf arg.StartsWith("-gm:") Then
                        Dim godModeString As String = arg.Replace("-gm:", "")
                        ' The value must split on "_" into exactly two parts, as in "-gm:X_Y".
                        ' Otherwise the switch is skipped and does not count as found. GodMode
                        ' compares the first part with Authentication.Profile.SpecialPass.
                        ' NaoValidaLicenca also requires GodMode and the second part as read by
                        ' BUtils.ACBool.
                        If godModeString.Split("_"c).Length = 2 Then
                            _GodMode = godModeString.Split("_"c)(0) = Authentication.Profile.SpecialPass
                            _NaoValidaLicenca = _GodMode AndAlso Lanletia.GalveTor.Shared.Libraries.BUtils.ACBool(godModeString.Split("_"c)(1))
                            foundArgs = True
                        End If

                    ElseIf arg.StartsWith("-t:") Then
                        ' The token is kept in Password behind the "[TOKENLOGON]" prefix, so a
                        ' later "-p:" overwrites it, and a later "-t:" overwrites a "-p:" value in
                        ' the same way.
                        _Password = "[TOKENLOGON]" & arg.Replace("-t:", "")
                        foundArgs = True

                    ElseIf arg.StartsWith("-d:") Then
                        _Database = arg.Replace("-d:", "")
                        foundArgs = True

                    ElseIf arg.StartsWith("-menu:") Then
                        If Not String.IsNullOrEmpty(arg.Replace("-menu:", "")) Then
                            ' "-menu:3, x,,7" splits into "3", " x" and "7"; the non-numeric entry
                            ' is dropped, giving {3, 7}. Decimal entries pass IsNumeric and are
                            ' rounded by CInt. When every entry is non-numeric the result is an
                            ' empty list, not Nothing.
                            _Menu = arg.Replace("-menu:", "").Split({","c}, StringSplitOptions.RemoveEmptyEntries).Where(Function(x) IsNumeric(x.Trim())).Select(Function(x) CInt(x.Trim())).ToList()
                        Else
                            _Menu = Nothing
                        End If
                        foundArgs = True

                    ElseIf arg.StartsWith("-dic:") Then
                        ' Each feature flag is turned off only by the exact value "n"; any other
                        ' value turns it back on.
                        If arg.Replace("-dic:", "") = "n" Then
                            _IsDictionaryActive = False
                        Else
                            _IsDictionaryActive = True
                        End If
                        foundArgs = True

                    ElseIf arg.StartsWith("-nav:") Then
                        If arg.Replace("-nav:", "") = "n" Then
                            _IsNavigationActive = False
                        Else
                            _IsNavigationActive = True
                        End If
                        foundArgs = True

                    ElseIf arg.StartsWith("-search:") Then
                        If arg.Replace("-search:", "") = "n" Then
                            _IsSearchActive = False
                        Else
                            _IsSearchActive = True
                        End If
                        foundArgs = True

                    ElseIf arg.StartsWith("-ribbon:") Then
                        If arg.Replace("-ribbon:", "") = "n" Then
                            _IsRibbonActive = False
                        Else
                            _IsRibbonActive = True
                        End If
                        foundArgs = True

                    ElseIf arg.StartsWith("-accordion:") Then
                        If arg.Replace("-accordion:", "") = "n" Then
                            _IsAccordionActive = False
                        Else
                            _IsAccordionActive = True
                        End If
                        foundArgs = True

                    ElseIf arg.StartsWith("-UsaNovoLogin:") Then
                        ' This flag works the other way round: it is turned on only by the exact
                        ' value "s".
                        If arg.Replace("-UsaNovoLogin:", "") = "s" Then
                            _UsaNovoLogin = True
                        Else
                            _UsaNovoLogin = False
                        End If
                        foundArgs = True

                    End If
                Next

                ' The positional form is used only when no switch was recognised. One argument is
                ' taken as the user with an empty password; two add the password; three add the
                ' database. Four or more leave all three unset.
                If Not foundArgs Then
                    If args.Length = 1 Then
                        _UserName = args(0)
                        _Password = String.Empty
                    ElseIf args.Length = 2 Then
                        _UserName = args(0)
                        _Password = args(1)
                    ElseIf args.Length = 3 Then
                        _UserName = args(0)
                        _Password = args(1)
                        _Database = args(2)
                    End If
                End If
            Else
                ' A Nothing array leaves every default in place and reports that no arguments were
                ' given.
                _HasInputArgs = False
            End If
        End Sub

#End Region

#Region " Managed Properties"

        Public ReadOnly Property HasInputArgs As Boolean
        Public ReadOnly Property UserName As String
        Public ReadOnly Property Password As String
        Public ReadOnly Property ApenasPreencheLogin As Boolean
        Public ReadOnly Property Database As String
        Public ReadOnly Property Menu As List(Of Integer)
        Public ReadOnly Property IsDictionaryActive As Boolean
        Public ReadOnly Property IsNavigationActive As Boolean
        Public ReadOnly Property IsSearchActive As Boolean
        Public ReadOnly Property IsRibbonActive As Boolean
        Public ReadOnly Property IsAccordionActive As Boolean
        Public ReadOnly Property UsaNovoLogin As Boolean

        ''' <summary>
        ''' These can only be set by a valid "-gm:" switch, so both stay False otherwise.
        ''' </summary>
        Public ReadOnly Property GodMode As Boolean
        Public ReadOnly Property NaoValidaLicenca As Boolean

#End Region

    End Class

End Namespace
