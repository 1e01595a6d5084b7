/*
 * Holds a date-time as three separately settable parts, a text form, a time-zone string and a
 * System.DateTime value, and nothing checks that the three agree.
 */
namespace Calvobex.GoogleMap.Directions.Results {
  public class DirectionsDateTime {
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private string text;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private string timeZone;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.DateTime value;
    public string Text {
      get => this.text;
      set => this.text = value;
    }
    public string TimeZone {
      get => this.timeZone;
      set => this.timeZone = value;
    }
    public System.DateTime Value {
      get => this.value;
      set => this.value = value;
    }
    public DirectionsDateTime() {
      this.Text = null;
      this.TimeZone = null;
      // Text and TimeZone start null, while Value is filled from DateMatcher.cfe() rather than
      // left at default(DateTime).
      this.Value = DateMatcher.cfe();
    }
  }
}
