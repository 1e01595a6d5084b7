' Gathers WinForms controls named "_<name>_<n>" anywhere below an owner control into a collection
' keyed by n, so derived lists can treat them like an array. The constructor tries indexes from 0
' upward and stops at the first one it cannot find. Each hit goes through SetIndex, which stores
' it and calls the subclass's AddEventHandlers, so one handler serves every control. Errors are
' shown in a critical message box instead of being thrown.
Imports System.Windows.Forms

Namespace Common.VB.UserControls.WinFormsControls
  Public MustInherit Class BaseControlList(Of T As Windows.Forms.Control)
    Private _ItemsDict As New Dictionary(Of Integer, T)
    Public Default ReadOnly Property Item(pintIndex As Integer) As T
      Get
        ' A missing index makes the dictionary throw, which shows a message box and returns
        ' Nothing.
        Item = Nothing

        Try
          Item = Me._ItemsDict(pintIndex)
        Catch ex As Exception
          MsgBox("Fehler: " & ex.Message & vbNewLine &
                "In Modul: BaseControlList.Item()", MsgBoxStyle.Critical, "Fehlermeldung...")
        End Try
      End Get
    End Property


    Public Sub New(pOwnerControl As Control, pstrName As String)
      MyBase.New()

      Try
        Dim intIndex As Integer = 0
        Dim itmControl As T = FindChildControl(pOwnerControl, pstrName, intIndex)

        ' The search stops at the first gap: with _Btn_0, _Btn_1 and _Btn_3, only indexes 0 and 1
        ' are collected.
        Do Until IsNothing(itmControl)
          SetIndex(itmControl, intIndex)
          intIndex += 1
          itmControl = FindChildControl(pOwnerControl, pstrName, intIndex)
        Loop
      Catch ex As Exception
        MsgBox("Fehler: " & ex.Message & vbNewLine & "In Modul: BaseControlList.New()", MsgBoxStyle.Critical, "Fehlermeldung...")
      End Try
    End Sub

    Private Function FindChildControl(pOwnerControl As Control, pstrName As String, pintIndex As Integer) As T
      FindChildControl = Nothing

      Try
        ' For name "Btn" and index 2 this searches for "_Btn_2" in all nested containers. The
        ' first match that is a T wins.
        Dim strName As String = "_" & pstrName & "_" & pintIndex.ToString()
        Dim itmControls() As Control = pOwnerControl.Controls.Find(strName, True)
        If itmControls.Length > 0 Then
          For Each ctlControl In itmControls
            Dim uCtl As T = TryCast(ctlControl, T)
            If Not (IsNothing(uCtl)) Then
              FindChildControl = uCtl
              Exit For
            End If
          Next
        End If
      Catch ex As Exception
        MsgBox("Fehler: " & ex.Message & vbNewLine & "In Modul: BaseControlList.FindChildControl()", MsgBoxStyle.Critical, "Fehlermeldung...")
      End Try
    End Function

    Public Function GetIndex(pItem As T) As Integer
      GetIndex = -1

      Try
        ' When nothing matches, FirstOrDefault returns a default pair with Key 0 and Value
        ' Nothing, so Value is tested rather than Key and -1 is kept.
        Dim kvpFound As KeyValuePair(Of Integer, T) = Me._ItemsDict.FirstOrDefault(Function(kvp As KeyValuePair(Of Integer, T)) kvp.Value.Equals(pItem))
        If Not IsNothing(kvpFound.Value) Then GetIndex = kvpFound.Key
      Catch ex As Exception
        MsgBox("Fehler: " & ex.Message & vbNewLine & "In Modul: BaseControlList.GetIndex()", MsgBoxStyle.Critical, "Fehlermeldung...")
      End Try
    End Function

    Public Sub SetIndex(pItem As T, pintIndex As Integer)
      Try
        ' A duplicate index makes Add throw before the handlers are attached, so that control is
        ' neither stored nor wired.
        Me._ItemsDict.Add(pintIndex, pItem)
        Me.AddEventHandlers(pItem)
      Catch ex As Exception
        MsgBox("Fehler: " & ex.Message & vbNewLine & "In Modul: BaseControlList.SetIndex()", MsgBoxStyle.Critical, "Fehlermeldung...")
      End Try
    End Sub

    Protected MustOverride Sub AddEventHandlers(pItem As T)

  End Class
End Namespace
