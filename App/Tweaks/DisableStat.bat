@echo off
rem Turns off the gathering of the boot files' layout, the statistic that their defragmentation follows.
reg add "HKLM\SOFTWARE\Microsoft\Windows\CurrentVersion\OptimalLayout" /v EnableAutoLayout /t REG_DWORD /d 0 /f
