@echo off
rem Turns off the defragmentation of the boot files at system start.
reg add "HKLM\SOFTWARE\Microsoft\Dfrg\BootOptimizeFunction" /v Enable /t REG_SZ /d N /f
