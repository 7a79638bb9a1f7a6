#!/usr/bin/env bash
# Stand-in for the installed backup agent: registers the small agent folder beside this script
# (jobs Daily and Weekly) as the agent's ClientDataDir in Mono's registry.
set -e
dir="$(cd "$(dirname "$0")/agent" && pwd)"
csharp -e "Microsoft.Win32.Registry.SetValue(@\"HKEY_LOCAL_MACHINE\\SOFTWARE\\TalviVel\\InfoStage\\Agent\", \"ClientDataDir\", \"$dir\");"
