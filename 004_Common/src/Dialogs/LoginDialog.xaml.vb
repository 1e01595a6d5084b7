' Lets the user choose one of a supplied list of login users and confirms the choice when the
' typed password equals that user's Password. SetLoginUsers fills an ObservableCollection with
' copies of the given users, and it must run before the window loads, because Loaded uses that
' collection as the DataContext. GetCurrentLoginUser reads the current item from WPF's default
' collection view for the same collection, which the bindings share. OK sets DialogResult to True
' only when the passwords match; Cancel just closes the window.
Imports System.Windows
Imports System.Windows.Data

Namespace Dialogs
''' <summary>
''' Interaktionslogik für LoginDialog.xaml
''' </summary>
Public Class LoginDialog
    ''' <summary>
    ''' LoginUserCollection
    ''' </summary>
    ''' <remarks>CollectionView of AutoSuggestBox-Items</remarks>
    Private _LoginUsersObservableCollection As ObjectModel.ObservableCollection(Of LoginUser)

    ''' <summary>
    ''' Returns the current LoginUser; CurrentItem is of type [Object] and must be set to [LoginUser]
    ''' </summary>
    ''' <remarks>CollectionView is declared as Type [Object]; Type must be set to LoginUser()</remarks>
    Public Function GetCurrentLoginUser() As LoginUser
        Dim pCurentLoginUser As LoginUser

        pCurentLoginUser = Nothing
        Try
            Dim pICollectionView As ComponentModel.ICollectionView
            Dim pListCollectionView As ListCollectionView

            ' GetDefaultView returns the shared view that bindings to this collection use, so its
            ' CurrentItem tracks the current position in the bound list.
            pICollectionView = CollectionViewSource.GetDefaultView(_LoginUsersObservableCollection)
            ' For an ObservableCollection the default view is a ListCollectionView, so this
            ' implicit conversion succeeds.
            pListCollectionView = pICollectionView
            ' TryCast yields Nothing when no item is current. Any exception raised during the
            ' lookup shows an error box and the function returns Nothing.
            pCurentLoginUser = TryCast(pListCollectionView.CurrentItem, LoginUser)
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & vbNewLine & "In Modul: LoginDialog.GetLoginUser()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        Return pCurentLoginUser
    End Function
    Public Sub SetLoginUsers(pLoginUsers As List(Of LoginUser))
        Dim pLoginUser As LoginUser

        ' The collection is created once and then only cleared and refilled, so a DataContext
        ' already bound to it keeps working.
        If IsNothing(_LoginUsersObservableCollection) Then
            _LoginUsersObservableCollection = New ObjectModel.ObservableCollection(Of LoginUser)
        End If

        _LoginUsersObservableCollection.Clear()
        ' pLoginUsers must not be Nothing, because For Each over Nothing throws.
        For Each pLoginUser In pLoginUsers
            ' Each entry is a new LoginUser filled by Copy, so the dialog holds its own copies and
            ' later changes to the caller's objects do not reach it.
            _LoginUsersObservableCollection.Add(New LoginUser)
            _LoginUsersObservableCollection(_LoginUsersObservableCollection.Count - 1).Copy(pLoginUser)
        Next
    End Sub
    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs)
        ' Closes without setting DialogResult, so a modal ShowDialog call returns False.
        Me.Close()
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim pLoginUser As LoginUser

            pLoginUser = GetCurrentLoginUser()
            If String.Equals(pwdPassword.Password, pLoginUser.Password) Then
                ' Setting DialogResult closes a window shown with ShowDialog, which then returns
                ' True; on a mismatch the window stays open for another try.
                Me.DialogResult = True
            Else
                MessageBox.Show("Ungültiges Passwort.", "Passwort-Eingabe", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & vbNewLine & "In Modul: LoginDialog.LoginDialog_Loaded()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub LoginDialog_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' Binds the window to the collection filled by SetLoginUsers; if that method has not
            ' run yet, the DataContext is Nothing.
            Me.DataContext = _LoginUsersObservableCollection
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & vbNewLine & "In Modul: LoginDialog.LoginDialog_Loaded()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

End Class
End Namespace
