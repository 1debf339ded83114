#!/bin/sh
# Lays out the updater site's data folder as an installed Combox holds it (Web.config points at /var/lib/lorvinor):
# Logs, Prod, Upgrade/CurrentVersion/VersionInfo.json (the installed version, 1.50.5.3) and applicationHost.xml,
# where stubs/WebAdministration keeps the web site's application pool. What is there already stays as it is.
# Use: sh lay-lorvinor.sh [folder, default /var/lib/lorvinor]
R=${1:-/var/lib/lorvinor}
mkdir -p "$R/Logs" "$R/Prod" "$R/Upgrade/CurrentVersion"
[ -e "$R/Upgrade/CurrentVersion/VersionInfo.json" ] || echo '{"Version":"1.50.5","BuildNumber":3,"MinUpgradeVersion":"1.0.0","LorviNorWebAppVersion":"1.0.0"}' > "$R/Upgrade/CurrentVersion/VersionInfo.json"
[ -e "$R/applicationHost.xml" ] || echo '<configuration><applicationPools><add name="DalraZo.website" state="Started"/></applicationPools></configuration>' > "$R/applicationHost.xml"
