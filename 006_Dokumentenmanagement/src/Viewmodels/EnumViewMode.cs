/*
 * Selects how documents are displayed: as tiles or as a grid.
 */
namespace Dokumentenmanagement.Viewmodels {
    public enum EnumViewMode {
        TileView,
        GridView
    }
}
