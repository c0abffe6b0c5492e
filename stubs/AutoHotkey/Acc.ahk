; Stand-in for Acc.ahk, the AutoHotkey library for Microsoft Active Accessibility used to read the court's Windows programs (Secção Central); not to be had here.
