#!/usr/bin/env bash
# Stand-ins for SQL Server and WinCC: registers in Mono's registry a SQL Server instance whose -e
# startup parameter points at plugins/sql/ERRORLOG, and plugins/wincc as WinCC's AdminProgDir.
set -e
dir="$(cd "$(dirname "$0")/plugins" && pwd)"
csharp -e "
Microsoft.Win32.Registry.SetValue(@\"HKEY_LOCAL_MACHINE\\SOFTWARE\\Microsoft\\Microsoft SQL Server\\Instance Names\\SQL\", \"MSSQLSERVER\", \"MSSQL15.MSSQLSERVER\");
Microsoft.Win32.Registry.SetValue(@\"HKEY_LOCAL_MACHINE\\SOFTWARE\\Microsoft\\Microsoft SQL Server\\MSSQL15.MSSQLSERVER\\MSSQLServer\\Parameters\", \"SQLArg1\", \"-e$dir/sql/ERRORLOG\");
Microsoft.Win32.Registry.SetValue(@\"HKEY_LOCAL_MACHINE\\SOFTWARE\\WOW6432Node\\TalviVel\\InfoStage\\CentralControl\", \"AdminProgDir\", \"$dir/wincc\");"
