@echo off
rem Turns on the defragmentation of the boot files at system start.
reg add "HKLM\SOFTWARE\Microsoft\Dfrg\BootOptimizeFunction" /v Enable /t REG_SZ /d Y /f
