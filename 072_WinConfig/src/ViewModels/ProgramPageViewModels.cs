using CommunityToolkit.Mvvm.ComponentModel;

namespace WinConfig.ViewModels;

// The pages of the other programs (Velvelor, OP, WinPlaner, WinBZP) show no data yet.
public class VelvelorPageViewModel : ObservableObject { }

public class OPPageViewModel : ObservableObject { }

public class WinPlanerPageViewModel : ObservableObject { }

public class WinBZPPageViewModel : ObservableObject { }
