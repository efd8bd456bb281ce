#!/usr/bin/env bash
# Builds everything and runs all tests under Mono (WinForms under Xvfb); the last line is
# "N passed, N failed".
set -uo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build TimeAttendance.sln -nologo -v q || exit 1
out=$(xvfb-run -a dotnet test TimeAttendance.sln --no-build -nologo 2>&1); rc=$?
echo "$out"
summary=$(echo "$out" | grep -E '^(Passed|Failed)! +- Failed:')
passed=$(echo "$summary" | sed -n 's/.*Passed: *\([0-9]*\),.*/\1/p' | awk '{s+=$1} END {print s+0}')
failed=$(echo "$summary" | sed -n 's/.*Failed: *\([0-9]*\),.*/\1/p' | awk '{s+=$1} END {print s+0}')
echo "$passed passed, $failed failed"
[ "$rc" -eq 0 ] && [ "$failed" -eq 0 ] && [ "$passed" -gt 0 ]
