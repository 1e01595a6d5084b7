Imports SoftSentryCheck
Imports Xunit

Namespace SoftSentryCheckTests

    Public Class SoftSentryTests

        ''' <summary>
        ''' What each button of MainWindow asks: without the products' softSENTRY DLLs every call answers 0,
        ''' which no button counts as activated (all need more than 100).
        ''' </summary>
        <Fact>
        Public Sub Buttons_OhneProduktDlls_KeineLizenz()
            With New SoftSentry
                Assert.Equal(0, .GetVelveLorLicense())
                Assert.Equal(0, .GetWinOposLicense())
                Assert.Equal(0, .GetWordMakroLicense())
                Assert.Equal(0, .GetWinJournalLicense())
                Assert.Equal(0, .GetWinMemoLicense())
                Assert.Equal(0, .GetWinFotoPlusLicense())
            End With
        End Sub

    End Class

End Namespace
