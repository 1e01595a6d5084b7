using Calvario.AdminServiceClient.Contract;

namespace WinConfig.Helpers;

public static class AppFreigabeChecker
{
    /// <summary>
    /// Each app to release needs a licence of the customer with room for one more release: a trial (negative
    /// count) has room, else the releases already given for the app must stay below the licence count, or below
    /// the new count of a pending approval of that licence. The apps without room are listed in invalidApprovals.
    /// </summary>
    public static bool CheckAppFreigabe(List<AppFreigabe> oldAppFreigabes, List<string> newAppFreigaben, List<AppLizenzen> lizenzenKunde,
        List<AppLizenzenApproval> lizenzenApproval, out List<string> invalidApprovals)
    {
        invalidApprovals = [];
        foreach (var appCode in newAppFreigaben)
        {
            var lizenz = lizenzenKunde.FirstOrDefault(l => l.AppCode == appCode);
            if (lizenz != null && lizenz.AnzahlLizenzen < 0)
                continue;
            var anzahl = lizenz == null ? 0 : lizenzenApproval.Where(a => a.AppLizenzenGuid == lizenz.AppLizenzenGuid)
                .Select(a => a.NeueAnzahl).Append(lizenz.AnzahlLizenzen).Max();
            if (oldAppFreigabes.Count(f => f.AppCode == appCode) >= anzahl)
                invalidApprovals.Add(CodexAppCode.GetAppName(appCode));
        }
        return invalidApprovals.Count == 0;
    }
}
