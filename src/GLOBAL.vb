''' <summary>
''' Holds process-wide state shared by the application: the current user, configuration and
''' customization objects, and product names and versions. Two tri-state flags are worked out
''' lazily. Each getter computes its value only while the backing field is NONE, then keeps
''' returning the cached value. Each setter overwrites it, so setting NONE makes the next read
''' compute again. The database-existence flag is also cached per day in a DbMinetra.conf file, so a
''' new process on the same day reads the file instead of running the check.
''' </summary>
Public Module [GLOBAL]

    Public gUsuario As Classes.CLS_USUARIO
    Public CONFIG As New BusinessLayer.CLS_Config99
    Public CONFIG_CORP As New BusinessLayer.CLS_ConfigCorp
    Public LoadFromDbMinetra As Boolean = False

    Public Customization As New CLS_Customization

    Public Const MinetraProductVersion As String = "5.2.3.7"
    Public SateliteProductVersion As String = "Satelite 8.2"
    Public SateliteProductName As String = "Satelite"

    ' No beforefieldinit with a shared constructor: Mono, like .NET Framework, initialises at first use.
    Sub New()
    End Sub

    Private eExistsDbMinetra As CLS_ENUMERATORS.eBoolean = CLS_ENUMERATORS.eBoolean.NONE
    Public Property ConnectionExistsDbMinetra() As CLS_ENUMERATORS.eBoolean
        Get

            ' Year, month and day are not zero padded, so month 3 is written as "3". A cached date
            ' matches only when this getter wrote it in the same form.
            Dim CurrentDate As String = String.Format("{0}-{1}-{2}", DateTime.Today.Year, DateTime.Today.Month, DateTime.Today.Day)
            ' By default the cache file sits in the directory of the assembly that called this
            ' getter.
            Dim CurrentDbMinetraFile As String = String.Format("{0}\DbMinetra.conf", System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetCallingAssembly().Location))

            ' If the working directory holds any file starting with "Evrera", the cache file goes
            ' there instead of next to the calling assembly.
            If System.IO.Directory.GetFiles(Environment.CurrentDirectory, "Evrera*").Length > 0 Then
                CurrentDbMinetraFile = String.Format("{0}\DbMinetra.conf", Environment.CurrentDirectory)
            End If

            Dim intStatus As Integer
            Dim VerifyDbMinetra As Boolean = True

            If eExistsDbMinetra = CLS_ENUMERATORS.eBoolean.NONE Then
                Try

                    If System.IO.File.Exists(CurrentDbMinetraFile) Then
                        ' The file holds "date|status". A missing second field or a non-numeric
                        ' status throws and is handled in the Catch below.
                        Dim StatusDbMinetra() = System.IO.File.ReadAllText(CurrentDbMinetraFile).Split("|")
                        ' An entry from an earlier day leaves VerifyDbMinetra True, so the check
                        ' runs again and the file is rewritten.
                        If StatusDbMinetra(0).ToString = CurrentDate Then
                            intStatus = CInt(StatusDbMinetra(1))
                            ' Any status other than 1 counts as NO.
                            If intStatus = 1 Then
                                eExistsDbMinetra = CLS_ENUMERATORS.eBoolean.YES
                            Else
                                eExistsDbMinetra = CLS_ENUMERATORS.eBoolean.NO
                            End If
                            VerifyDbMinetra = False
                        End If
                    End If

                    If VerifyDbMinetra Then
                        If CONFIG_CORP.VerifyExistDbMinetra() Then
                            eExistsDbMinetra = CLS_ENUMERATORS.eBoolean.YES
                        Else
                            eExistsDbMinetra = CLS_ENUMERATORS.eBoolean.NO
                        End If
                        intStatus = eExistsDbMinetra
                        ' The enum's numeric value is stored as the status that a later read
                        ' compares with 1.
                        System.IO.File.WriteAllText(CurrentDbMinetraFile, String.Format("{0}|{1}", CurrentDate, intStatus.ToString))
                    End If


                Catch ex As Exception
                    ' A failure before the value is known gives NO: missing or malformed fields, or
                    ' the check itself. A failure writing the file keeps the checked value.
                    If eExistsDbMinetra = CLS_ENUMERATORS.eBoolean.NONE Then eExistsDbMinetra = CLS_ENUMERATORS.eBoolean.NO
                End Try
            End If
            Return eExistsDbMinetra
        End Get
        Set(value As CLS_ENUMERATORS.eBoolean)
            eExistsDbMinetra = value
        End Set
    End Property

    Private eForceUseOldEncrypt As CLS_ENUMERATORS.eBoolean = CLS_ENUMERATORS.eBoolean.NONE
    Public Property ForceUseOldEncrypt() As CLS_ENUMERATORS.eBoolean
        Get

            If eForceUseOldEncrypt = CLS_ENUMERATORS.eBoolean.NONE Then
                ' NO is stored before the query, so a missing procedure or any failure leaves NO.
                ' The database is then not asked again until the value is set back to NONE.
                eForceUseOldEncrypt = CLS_ENUMERATORS.eBoolean.NO

                Try
                    If DataAccess.SqlHelper.StoreProcedureExists("UC_DocManager_ForceOldEncrypt", CONFIG.SystemConnectionString) Then

                        Dim value As Object = DataAccess.SqlHelper.ExecuteStoredProcedure("UC_DocManager_ForceOldEncrypt", Nothing, CONFIG.SystemConnectionString)

                        ' YES is set only for a non-null numeric result equal to 1. Anything else
                        ' keeps NO.
                        If value IsNot Nothing AndAlso Not IsDBNull(value) AndAlso IsNumeric(value) AndAlso value = 1 Then
                            eForceUseOldEncrypt = CLS_ENUMERATORS.eBoolean.YES
                        End If
                    End If
                Catch
                End Try

            End If
            Return eForceUseOldEncrypt
        End Get
        Set(value As CLS_ENUMERATORS.eBoolean)
            eForceUseOldEncrypt = value
        End Set
    End Property

End Module
