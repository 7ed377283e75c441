#!/usr/bin/env bash
# Stand-in for the Windows registry's per-user classes: runs a command with a fresh Mono
# registry of its own, in which HKEY_CURRENT_USER\Software\Classes exists and
# HKEY_CLASSES_ROOT is that same key, as Windows shows it.
# Mono keeps CurrentUser under $HOME/.mono/registry and ClassesRoot in the folder named by
# MONO_REGISTRY_PATH, with key folders in lower case. The command gets a HOME of its own, so
# it never touches the user's registry; the dotnet SDK keeps its own folders.
# Usage: bash stubs/mono-registry.sh COMMAND [ARGUMENT...]
set -euo pipefail
root=$(mktemp -d)
trap 'rm -rf "$root"' EXIT
export NUGET_PACKAGES="${NUGET_PACKAGES:-$HOME/.nuget/packages}"
export DOTNET_CLI_HOME="${DOTNET_CLI_HOME:-$HOME}"
export HOME="$root/home" MONO_REGISTRY_PATH="$root/machine"
classes="$HOME/.mono/registry/CurrentUser/software/classes"
mkdir -p "$classes" "$MONO_REGISTRY_PATH"
ln -s "$classes" "$MONO_REGISTRY_PATH/ClassesRoot"
"$@"
