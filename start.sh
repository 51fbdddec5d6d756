#!/usr/bin/env bash
# Builds, then starts the program with its stand-ins: the site stand-in (stubs/site) on 127.0.0.1,
# reached through http_proxy, and the stand-in renderer for the WebBrowser control (stubs/mono-webkit).
# Settings (environment): SITE_PORT (8642), SITE_ACCOUNTS (the accounts file), SITE_NEWEST (the newest
# version the update page offers; 310, the program's own, offers none), SITE_DOWNLOAD (the file the
# download page sends; the built program). Without a display it runs under xvfb-run.
set -eu
cd "$(dirname "$0")"
dotnet build zalmenia.slnx -nologo -v q
out=bin/Debug/net48
port=${SITE_PORT:-8642}
data=${XDG_DATA_HOME:-$HOME/.local/share}/zalmenia-site
mkdir -p "$data"
mono stubs/site/$out/site.exe "$port" "${SITE_ACCOUNTS:-$data/accounts.txt}" "${SITE_NEWEST:-310}" "${SITE_DOWNLOAD:-$PWD/src/$out/zalmenia.exe}" &
site=$!
trap 'kill $site 2>/dev/null' EXIT
sleep 1
export http_proxy=http://127.0.0.1:$port MONO_IOMAP=all MONO_BROWSER_ENGINE=webkit MONO_PATH=$PWD/stubs/mono-webkit/$out
if [ -n "${DISPLAY:-}" ]; then mono src/$out/zalmenia.exe; else xvfb-run -a -s "-screen 0 1024x768x24" mono src/$out/zalmenia.exe; fi
