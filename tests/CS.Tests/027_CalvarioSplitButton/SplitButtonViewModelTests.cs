// The split button's job: a click runs the current item's action; a picked item becomes current and runs.
using System.Collections.Generic;
using Calvario.SplitButton;
using Xunit;

namespace CS.Tests.SplitButton
{
    public class SplitButtonViewModelTests
    {
        [Fact]
        public void Klick_FuehrtAktuellenAus_GewaehlterWirdAktuell()
        {
            // Records which item actions ran, in order.
            var ausgefuehrt = new List<string>();
            var items = new[]
            {
                new SplitButtonItem { Caption = "Mail-Import", Action = () => ausgefuehrt.Add("import") },
                new SplitButtonItem { Caption = "Ordner wählen", Action = () => ausgefuehrt.Add("ordner") },
            };
            var vm = new SplitButtonViewModel(items);
            var geaendert = new List<string>();
            // Collects every change notification, so the test can prove the current item is
            // announced once.
            vm.PropertyChanged += (s, e) => geaendert.Add(e.PropertyName);

            // A null parameter runs the current item, which is the first item at start.
            vm.ClickCommand.Execute(null);
            // Passing an item makes it current and then runs it.
            vm.ClickCommand.Execute(vm.ButtonItems[1]);
            // The item picked last is now the one run by a plain click.
            vm.ClickCommand.Execute(null);

            Assert.Equal(new[] { "import", "ordner", "ordner" }, ausgefuehrt);
            Assert.Same(vm.ButtonItems[1], vm.CurrentButtonItem);
            // Three clicks raise exactly one notification: only the pick changed the current item.
            Assert.Equal(new[] { nameof(SplitButtonViewModel.CurrentButtonItem) }, geaendert);
        }

        [Fact]
        public void LeereListe_KlickTutNichts()
        {
            // With no items there is no current item, and a click must finish without throwing.
            var vm = new SplitButtonViewModel(new SplitButtonItem[0]);
            Assert.Null(vm.CurrentButtonItem);
            vm.ClickCommand.Execute(null);
        }
    }
}
