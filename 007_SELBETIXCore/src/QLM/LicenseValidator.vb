Imports QlmLicenseLib

Namespace QLM
    Public Class LicenseValidator
        Dim _license As QlmLicense
        Dim _activationKey As String
        Dim _computerKey As String
        Dim _isEvaluation As Boolean
        Dim _evaluationExpired As Boolean
        Dim _evaluationRemainingDays As Integer

        Public Sub New()
            '#** QLM license validation.
            ' Create the QlmLicense object. It will be used to validate the license. 
            _license = New QlmLicense

            '#** Set the product information. It must match the information defined on the License Server. 
            _license.DefineProduct(3, "Virtual Cover Creator", 3, 0, "<ENCRYPTION_KEY>", "{00000000-0000-0000-0000-000000000000}")

            '#** Set the public key used by your license servers. This is the public key corresponding to the private key used to create the license keys. 
            _license.PublicKey = "FapD1G47e0/aMg=="
            _isEvaluation = False
            _evaluationExpired = True
            _evaluationRemainingDays = -1
        End Sub

        '#** ValidateLicenseAtStartup(): 
        '#** This function will read the keys from the application registry and validate the license. 
        '#** It uses ValidateLicense() and has the same return values. 
        Public Function ValidateLicenseAtStartup(ByVal computerID As String, ByRef needsActivation As Boolean, ByRef errorMsg As String) As Boolean
            Dim activationKey As String = String.Empty
            Dim computerKey As String = String.Empty

            errorMsg = String.Empty
            needsActivation = False
            _license.ReadKeys(_activationKey, _computerKey)

            If Not String.IsNullOrEmpty(activationKey) Then
                _activationKey = activationKey
            End If
            If Not String.IsNullOrEmpty(computerKey) Then
                _computerKey = computerKey
            End If

            Return ValidateLicense(_activationKey, _computerKey, computerID, needsActivation, errorMsg)
        End Function

        '#** ValidateLicense(): 
        '#** This function validates the license of your software using 2 license keys:
        '#** One is called Computer License Key, the other Activation License Key.
        '#** If the computer License Key is present, it is used for validation. It means that the current computer has already been activated.
        '#** If the computer License Key is not present, this function uses the Activation License Key.
        '#** If the Activation License Key is present and valid for the current computer, the function returns True. 
        '#** It also saves the Computer Key in the application registry. 
        ' needsActivation: If the license is not valid and requires activation, the function returns False and activation is needed.
        ' errorMsg: If the license is not valid, the error message explains why.
        Public Function ValidateLicense(ByVal activationKey As String, ByVal computerKey As String, ByVal computerID As String, ByRef needsActivation As Boolean, ByRef errorMsg As String) As Boolean
            Dim lStatus As ELicenseStatus
            Dim valid As Boolean
            Dim licenseKey As String

            Try
                needsActivation = False

                'if we have a computer key, use it 
                If Not String.IsNullOrEmpty(computerKey) Then
                    licenseKey = computerKey
                ElseIf Not String.IsNullOrEmpty(activationKey) Then
                    'else try the activation key  
                    licenseKey = activationKey
                Else
                    Return False
                End If

                errorMsg = _license.ValidateLicenseEx(licenseKey, computerID)
                lStatus = _license.GetStatus

                If IsTrue(lStatus, ELicenseStatus.STATUS_INVALID_PRODUCT_CODE) _
                    Or IsTrue(lStatus, ELicenseStatus.STATUS_TAMPERED) _
                    Or IsTrue(lStatus, ELicenseStatus.STATUS_INVALID_SIGNATURE) _
                    Or IsTrue(lStatus, ELicenseStatus.STATUS_MISSING_INFORMATION) _
                    Or IsTrue(lStatus, ELicenseStatus.STATUS_CORRUPTED) Then
                    'invalid cases: just fail the validation. 
                    valid = False

                ElseIf IsTrue(lStatus, ELicenseStatus.STATUS_EVALUATION) Then
                    _isEvaluation = True
                    'This is an evaluation key that was activated previously. 

                    If IsTrue(lStatus, ELicenseStatus.STATUS_EXPIRED) Then
                        'The evaluation period is expired. It is possible to prevent entering a new activation key in this case. 
                        'This can be done by setting valid to True instead of False. 
                        valid = False
                        _evaluationExpired = True
                    Else
                        'It is a valid evaluation. 
                        valid = True
                        _evaluationRemainingDays = _license.DaysLeft
                    End If

                ElseIf IsTrue(lStatus, ELicenseStatus.STATUS_GENUINE) Then
                    'it is a genuine license: authorize access. 
                    valid = True
                End If

                'if the validation has succeeded, store the keys if needed. 
                If valid Then
                    If _license.LicenseType = ELicenseType.LICENSE_BLOCKED Then
                        needsActivation = True
                        valid = False
                    Else
                        _license.StoreKeys(activationKey, computerKey)
                    End If
                End If

                Return valid

            Catch ex As Exception
                MsgBox("Exception: " & ex.Message)
            End Try
        End Function

        Public Sub DeleteKeys()
            '#** Call this method to delete the keys from the registry. 
            _license.DeleteKeys()
        End Sub

        Public ReadOnly Property ActivationKey() As String
            Get
                Return _activationKey
            End Get
        End Property

        Public ReadOnly Property ComputerKey() As String
            Get
                Return _computerKey
            End Get
        End Property

        Public ReadOnly Property QlmLicense() As QlmLicense
            Get
                Return _license
            End Get
        End Property

        Public ReadOnly Property IsEvaluation() As Boolean
            Get
                Return _isEvaluation
            End Get
        End Property

        Public ReadOnly Property EvaluationExpired() As Boolean
            Get
                Return _evaluationExpired
            End Get
        End Property

        Public ReadOnly Property EvaluationRemainingDays() As Integer
            Get
                Return _evaluationRemainingDays
            End Get
        End Property

        Private Function IsTrue(ByVal nVal1 As Integer, ByVal nVal2 As Integer) As Boolean
            If (nVal1 And nVal2) = nVal1 Or (nVal1 And nVal2) = nVal2 Then
                IsTrue = True
            Else
                IsTrue = False
            End If
        End Function
    End Class
End Namespace
