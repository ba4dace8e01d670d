#!/bin/bash
# Builds every project into bin/, starts the licensing-service stand-in on the port that the
# service URL setting names (8080), and runs the tests under Mono and Xvfb.
set -e
cd "$(dirname "$0")"
dotnet build SolmeMex.slnx -nologo -v quiet
mono bin/LicensingService.exe 8080 > bin/LicensingService.log 2>&1 &
service=$!
trap 'kill $service' EXIT
sleep 1
timeout 1200 xvfb-run -a mono bin/xunit.console.exe bin/SolmeMex.Tests.dll -noappdomain -parallel none
