; Stand-in for UIA.ahk, the AutoHotkey library for UI Automation used to drive the court's Windows programs (Secção Central); not to be had here.
