#!/bin/sh
# Stand-in for the Windows installer of GalsaLia!, which is not part of the project. It lays the
# built GalsaLia.exe, SelviTix.exe and DBUpdater.exe, data.db.blank and a data.db made from it
# with one user into one folder, runs the updater on data.db as the installer did, and writes the
# install folder (Path) and the Run value that SelviTix reads into Mono's registry for the
# current user. Usage, after the build: sh stubs/install.sh [folder]   (default ~/GalsaLia)
set -e
src=$(cd "$(dirname "$0")/.." && pwd)
dest=${1:-$HOME/GalsaLia}
mkdir -p "$dest"
cp "$src"/src/GalsaLia/bin/Release/net48/* "$src"/src/DBUpdater/bin/Release/net48/DBUpdater.exe "$dest"
cd "$dest"
if [ ! -f data.db ]; then
	cp data.db.blank data.db
	csharp -r:Mono.Data.Sqlite -e 'var c = new Mono.Data.Sqlite.SqliteConnection("Data Source=data.db"); c.Open(); var k = c.CreateCommand(); k.CommandText = "insert into hdUsers(username) values(@name)"; k.Parameters.AddWithValue("@name", System.Environment.UserName); k.ExecuteNonQuery(); c.Close();'
fi
mono DBUpdater.exe /update data.db
mono DBUpdater.exe /restore data.db
# Path ends in / so that Path & "\GalsaLia.exe" names a file in this folder under Mono as well.
DEST="$(pwd)/" csharp -e 'var k = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\\GalsaLia Software\\GalsaLia!"); k.SetValue("Path", System.Environment.GetEnvironmentVariable("DEST")); k.Close(); k = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\\Microsoft\\Windows\\CurrentVersion\\Run"); k.SetValue("SelviTix", System.Environment.GetEnvironmentVariable("DEST") + "\\SelviTix.exe"); k.Close();'
echo "Installed in $dest"
