#!/usr/bin/env bash
# Stand-in for the Hyper-V agents: registers in Mono's registry the Hyper-V host and management
# keys with plugins/hyperv-host and plugins/hyperv-management as their folders. This puts the
# collector in its Hyper-V mode (no jobs to pick); "register-hyperv.sh remove" takes them away.
set -e
dir="$(cd "$(dirname "$0")/plugins" && pwd)"
if [ "$1" = remove ]; then
  csharp -e "
Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(@\"SOFTWARE\\TalviVel\\InfoStage\\Hyper-V Agent Host\", false);
Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(@\"SOFTWARE\\TalviVel\\InfoStage\\Hyper-V Agent Management\", false);"
else
  csharp -e "
Microsoft.Win32.Registry.SetValue(@\"HKEY_LOCAL_MACHINE\\SOFTWARE\\TalviVel\\InfoStage\\Hyper-V Agent Host\", \"InstallDir\", \"$dir/hyperv-host\");
Microsoft.Win32.Registry.SetValue(@\"HKEY_LOCAL_MACHINE\\SOFTWARE\\TalviVel\\InfoStage\\Hyper-V Agent Management\", \"ClientDataDir\", \"$dir/hyperv-management\");"
fi
