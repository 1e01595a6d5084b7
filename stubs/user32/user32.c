/* Stand-in for the two user32 hotkey functions that 016 WinTelefoniePlus declares ("User32.dll"), for Mono on Linux
 * (not Windows' code). The X display has no system-wide hotkeys for a program to register: RegisterHotKey answers 0
 * (not registered), as Windows does for a key that is taken, so WM_HOTKEY never comes; UnregisterHotKey answers 0
 * (nothing was registered). Build (build.sh): gcc -shared -fPIC -O2 -o bin/libUser32.so user32.c */
int RegisterHotKey(void *hwnd, int id, unsigned int modifiers, unsigned int vk) { return 0; }
int UnregisterHotKey(void *hwnd, int id) { return 0; }
