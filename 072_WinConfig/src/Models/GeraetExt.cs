/*
 * Bundles a mobile device with its employee assignment and that employee's login record, so one
 * list row can show all three; callers pass empty objects when no assignment is found.
 */
using Calvario.AdminServiceClient.Contract;

namespace WinConfig.Models
{
    public class GeraetExt
    {
        public MobilGeraet MobilGeraet { get; set; } = null;
        public MitarbeiterGeraet MitarbeiterGeraet { get; set; } = null;
        public MitarbeiterLogin MitarbeiterLogin { get; set; } = null;

        public GeraetExt(MobilGeraet geraet, MitarbeiterGeraet mitarbeiterGeraet, MitarbeiterLogin mitarbeiterLogin)
        {
            MobilGeraet = geraet;
            MitarbeiterGeraet = mitarbeiterGeraet;
            MitarbeiterLogin = mitarbeiterLogin;

        }
    }
}
