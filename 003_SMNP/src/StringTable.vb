' String values of the SMNP console program (Module1.vb), one function per string it uses.
' The values are what Module1 uses: console messages, Linux shell commands run over SSH
' and the keys its Parse* functions look for in their output, SNMP OIDs, SQL fragments and TabVar codes of the store,
' the key-derivation parts (the same key as Database's). Plain values: nothing here is encoded.
Namespace Global.Localization

    ''' <summary>
    ''' Each member is a Shared, parameterless function returning fixed text, so no instance is
    ''' needed and every call gives the same value; GetString299 is the one exception, reading the
    ''' LICENCE_URL environment variable again on each call. Several values appear twice under
    ''' different numbers (GetString104 and GetString106, GetString137 and GetString142, GetString53
    ''' and GetString84, GetString9 and GetString70, GetString78 and GetString87, GetString115 and
    ''' GetString189, GetString38 and GetString291). Changing one copy leaves its twin as it was.
    ''' </summary>
    Public Class StringTable

        ' Empty string (also the key-derivation A part)
        Public Shared Function GetString0() As String
            Return ""
        End Function

        ' Key derivation: tocco
        Public Shared Function GetString1() As String
            Return "k3Y"
        End Function

        ' rombo: swapped with GetString3
        Public Shared Function GetString2() As String
            Return "/"
        End Function

        Public Shared Function GetString3() As String
            Return "_"
        End Function

        ' linea separators
        Public Shared Function GetString4() As String
            Return "-"
        End Function

        Public Shared Function GetString5() As String
            Return "="
        End Function

        Public Shared Function GetString6() As String
            Return "0"
        End Function

        ' Culture for My.Application.ChangeCulture
        Public Shared Function GetString7() As String
            ' Under en-US the decimal separator is a dot and the MMM pattern matches English month
            ' abbreviations. A value such as "4200.0000" and the dates of GetString145 and
            ' GetString146 therefore parse the same way whatever the machine's own culture is.
            Return "en-US"
        End Function

        ' cerchio(..., 1) -> "Alpha"
        Public Shared Function GetString8() As String
            Return "zoAlphaoBetaoGamma"
        End Function

        Public Shared Function GetString9() As String
            Return "#"
        End Function

        Public Shared Function GetString10() As String
            Return "Asset"
        End Function

        Public Shared Function GetString11() As String
            Return "Tool"
        End Function

        ' cerchio(..., 9) -> "5"
        Public Shared Function GetString12() As String
            Return "0o1o2o3o4o5o6oDelta"
        End Function

        ' Main
        Public Shared Function GetString13() As String
            ' The text ends in a colon and a space so that the detail of the failure can follow it
            ' directly in one message line.
            Return "Error reading the configuration: "
        End Function

        Public Shared Function GetString14() As String
            Return " Licence active"
        End Function

        Public Shared Function GetString15() As String
            Return "Licence active: SNMP and SSH scan started"
        End Function

        Public Shared Function GetString16() As String
            Return "Licence not valid or expired: scan not started"
        End Function

        Public Shared Function GetString17() As String
            Return "Scan completed, waiting for the next poll"
        End Function

        Public Shared Function GetString18() As String
            Return "Scan error: "
        End Function

        ' Keyboard-interactive / su password prompt (HandleKeyEvent ignores case)
        Public Shared Function GetString19() As String
            Return "Password"
        End Function

        ' Placeholder for a value not found yet
        Public Shared Function GetString20() As String
            Return "N/A"
        End Function

        ' lshw parsing: section names kept in 'atomica' and the keys that switch them
        Public Shared Function GetString21() As String
            Return "computer"
        End Function

        Public Shared Function GetString22() As String
            ' lshw prints properties as indented "key: value" lines under a node line. The keys
            ' here carry their colon, so they match only a label ending at that colon and not a
            ' line that merely contains the word.
            Return "description:"
        End Function

        Public Shared Function GetString23() As String
            ' This key is in lower case, while hostnamectl prints "Static hostname:"
            ' (GetString48), so it can match that line only after the line has been lower-cased.
            Return "static hostname:"
        End Function

        Public Shared Function GetString24() As String
            Return "product:"
        End Function

        Public Shared Function GetString25() As String
            Return "serial:"
        End Function

        Public Shared Function GetString26() As String
            ' lshw can print "enabledcores=" on the same configuration line, and that also
            ' contains this key. In "cores=4 enabledcores=4 threads=8" the first occurrence is the
            ' real cores value; a later one is not.
            Return "cores="
        End Function

        Public Shared Function GetString27() As String
            Return "threads="
        End Function

        Public Shared Function GetString28() As String
            ' Boolean.ToString gives exactly "False" or "True" (GetString79), and Boolean.Parse
            ' accepts either spelling in any letter case.
            Return "False"
        End Function

        Public Shared Function GetString29() As String
            Return "1"
        End Function

        Public Shared Function GetString30() As String
            Return "2"
        End Function

        Public Shared Function GetString31() As String
            ' Any trimmed lshw line that starts with this marker opens a new node, so it ends
            ' whatever section the previous node line had started.
            Return "*-"
        End Function

        Public Shared Function GetString32() As String
            ' lshw appends ":N" to repeated node names, as in "*-bank:0". A prefix test on a node
            ' name therefore also accepts its numbered forms.
            Return "*-firmware"
        End Function

        Public Shared Function GetString33() As String
            Return "firmware"
        End Function

        Public Shared Function GetString34() As String
            Return "vendor:"
        End Function

        Public Shared Function GetString35() As String
            Return "version:"
        End Function

        Public Shared Function GetString36() As String
            Return "date:"
        End Function

        ' ParselshwComputer: the memory node; its size (GiB) x 1024 is the computer's PhisycalMemory (MiB)
        Public Shared Function GetString37() As String
            ' Worked case for the rule above: "size: 16GiB" gives 16, and 16 × 1024 = 16384 MiB.
            Return "*-memory"
        End Function

        Public Shared Function GetString38() As String
            Return "memory"
        End Function

        Public Shared Function GetString39() As String
            Return "size:"
        End Function

        Public Shared Function GetString40() As String
            Return "capacity:"
        End Function

        Public Shared Function GetString41() As String
            Return "*-display"
        End Function

        Public Shared Function GetString42() As String
            Return "display"
        End Function

        Public Shared Function GetString43() As String
            ' On a display node lshw prints the bus clock with its unit attached, as in "clock:
            ' 33MHz".
            Return "clock:"
        End Function

        Public Shared Function GetString44() As String
            ' A single space is the separator used when a "key: value" line or a multi-word value
            ' is split into words.
            Return " "
        End Function

        Public Shared Function GetString45() As String
            Return "*-network"
        End Function

        Public Shared Function GetString46() As String
            Return "network"
        End Function

        Public Shared Function GetString47() As String
            Return "net"
        End Function

        ' hostnamectl / dmidecode -t system block
        Public Shared Function GetString48() As String
            ' hostnamectl labels this line "Static hostname: name". It prints "Transient hostname"
            ' (GetString51) only when that name differs from the static one.
            Return "Static hostname"
        End Function

        Public Shared Function GetString49() As String
            Return "system"
        End Function

        Public Shared Function GetString50() As String
            ' dmidecode -t system prints this heading and then indented fields. Fields such as
            ' Manufacturer: and Product Name: that follow it, up to the next heading, describe the
            ' system.
            Return "System Information"
        End Function

        Public Shared Function GetString51() As String
            Return "Transient hostname"
        End Function

        Public Shared Function GetString52() As String
            Return "Product Name:"
        End Function

        ' dmidecode -t system: the maker, passed to Computer as Manufacturer
        Public Shared Function GetString53() As String
            Return "Manufacturer:"
        End Function

        Public Shared Function GetString54() As String
            Return "Operating System"
        End Function

        Public Shared Function GetString55() As String
            Return "Unknown"
        End Function

        Public Shared Function GetString56() As String
            Return "No"
        End Function

        ' lshw display configuration line: depth=.. driver=.. (driver is the 3rd '=' part)
        Public Shared Function GetString57() As String
            ' Trace: "depth=32 driver=abc latency=0" split on '=' gives "depth", "32 driver", "abc
            ' latency" and "0". The third part is "abc latency", and its first word is the driver.
            Return "depth="
        End Function

        ' ConvertToMB units (df -BM prints sizes as 1234M)
        Public Shared Function GetString58() As String
            ' A size ending in "MB" ends in B, not M, so this suffix and the "M" of GetString59
            ' are separate tests. With df -BM a row reads like "1234M"; dropping the M leaves
            ' 1234.
            Return "MB"
        End Function

        Public Shared Function GetString59() As String
            Return "M"
        End Function

        Public Shared Function GetString60() As String
            Return "Invalid size value"
        End Function

        Public Shared Function GetString61() As String
            Return "G"
        End Function

        ' ParseDisK: lines skipped (df header, pseudo file systems, the echoed command, df errors, prompts)
        Public Shared Function GetString62() As String
            ' df's header begins "Filesystem" with a capital F, so this lower-case key matches it
            ' only against lower-cased text.
            Return "filesystem"
        End Function

        Public Shared Function GetString63() As String
            Return "tmpfs"
        End Function

        Public Shared Function GetString64() As String
            Return "udev"
        End Function

        Public Shared Function GetString65() As String
            ' As a prefix this covers every loop device, /dev/loop0, /dev/loop1 and so on, with
            ' one test.
            Return "/dev/loop"
        End Function

        Public Shared Function GetString66() As String
            ' "--output" occurs in the echoed df command (GetString183) and never in a data row,
            ' so a line holding it is the command itself.
            Return "--output"
        End Function

        Public Shared Function GetString67() As String
            ' df writes its errors as "df: path: message". The colon and space keep a data row
            ' whose source only happens to contain "df" from being taken as an error.
            Return "df: "
        End Function

        Public Shared Function GetString68() As String
            Return ControlChars.Tab
        End Function

        Public Shared Function GetString69() As String
            ' Shell prompts end in "$" for an ordinary user and "#" for root. Output read from an
            ' interactive shell carries these prompt lines along with the command output.
            Return "$"
        End Function

        Public Shared Function GetString70() As String
            Return "#"
        End Function

        Public Shared Function GetString71() As String
            Return " - "
        End Function

        ' ConvertPrefixToSubnetMask
        Public Shared Function GetString72() As String
            Return "prefix"
        End Function

        Public Shared Function GetString73() As String
            Return "{0}.{1}.{2}.{3}"
        End Function

        ' ParseNetwork: nmcli device show
        Public Shared Function GetString74() As String
            Return "GENERAL.DEVICE:"
        End Function

        Public Shared Function GetString75() As String
            ' This key has no colon because nmcli numbers address lines, as in "IP4.ADDRESS[1]:
            ' a.b.c.d/24". A prefix test finds every numbered line, and the part after '/' (24
            ' here) is the prefix length.
            Return "IP4.ADDRESS"
        End Function

        Public Shared Function GetString76() As String
            Return "IP4.GATEWAY:"
        End Function

        Public Shared Function GetString77() As String
            ' The value of GENERAL.HWADDR is a MAC written with colons. Splitting such a line on
            ' ':' would cut the address into six pieces, so the value is the text after the key.
            Return "GENERAL.HWADDR:"
        End Function

        Public Shared Function GetString78() As String
            Return ":"
        End Function

        Public Shared Function GetString79() As String
            Return "True"
        End Function

        ' Regex: runs of white space
        Public Shared Function GetString80() As String
            ' As a Regex pattern this treats any run of spaces or tabs as one separator. "a
            ' b\tc" splits into three fields, where String.Split on one space would give empty
            ' fields.
            Return "\s+"
        End Function

        ' ParselsOS: hostnamectl
        Public Shared Function GetString81() As String
            ' This form carries a colon, unlike GetString54, so it matches only hostnamectl's
            ' "Operating System: ..." line and not other text naming the operating system.
            Return "Operating System:"
        End Function

        Public Shared Function GetString82() As String
            Return "Kernel:"
        End Function

        Public Shared Function GetString83() As String
            Return "Architecture:"
        End Function

        Public Shared Function GetString84() As String
            Return "Manufacturer:"
        End Function

        ' ParselshwUser: lines 'name uid /home/dir' of the user list
        Public Shared Function GetString85() As String
            ' GetString165 prints lines such as "user1 1000 /home/user1". The leading space makes
            ' the test hit the home-directory field. A line such as "root 0 /root" lacks it and is
            ' left out.
            Return " /home/"
        End Function

        Public Shared Function GetString86() As String
            Return ControlChars.Lf
        End Function

        Public Shared Function GetString87() As String
            Return ":"
        End Function

        ' ParselsSystemD: systemctl list-units (failed-unit mark, ACTIVE column, header)
        Public Shared Function GetString88() As String
            ' Two-character mark with a trailing space. A line starting with it carries the
            ' failed-unit mark ahead of the unit name, so the name and the columns begin after
            ' these two characters.
            Return "* "
        End Function

        Public Shared Function GetString89() As String
            Return "active"
        End Function

        Public Shared Function GetString90() As String
            Return "failed"
        End Function

        Public Shared Function GetString91() As String
            Return "act"
        End Function

        Public Shared Function GetString92() As String
            ' systemctl's column header begins with "UNIT". The line holding it names the columns
            ' and carries no unit.
            Return "UNIT"
        End Function

        ' ExtractGBValue: lshw size '20GiB (21GB)'
        Public Shared Function GetString93() As String
            Return "("
        End Function

        Public Shared Function GetString94() As String
            ' ExtractGBValue takes the number between "(" and "GB)". "20GiB (21GB)" gives 21.
            ' After the sed of GetString179, "(2TB)" reads "(2000GB)" and gives 2000.
            Return "GB)"
        End Function

        ' ParsePhysicalDisk: lshw -class disk
        Public Shared Function GetString95() As String
            ' lshw numbers several disks as "*-disk:0", "*-disk:1", so each such node line starts
            ' one disk record.
            Return "*-disk"
        End Function

        Public Shared Function GetString96() As String
            Return "model:"
        End Function

        Public Shared Function GetString97() As String
            Return "ssd"
        End Function

        Public Shared Function GetString98() As String
            ' Lower-case search words paired with the upper-case labels stored for them: "ssd"
            ' goes with "SSD" and "hdd" with "HDD". The words match only after the searched text
            ' has been lower-cased.
            Return "SSD"
        End Function

        Public Shared Function GetString99() As String
            Return "hdd"
        End Function

        Public Shared Function GetString100() As String
            Return "HDD"
        End Function

        Public Shared Function GetString101() As String
            Return "rpm"
        End Function

        Public Shared Function GetString102() As String
            ' Upper case, so this word matches model strings that spell it in capitals without
            ' needing a lower-case conversion.
            Return "HARDDISK"
        End Function

        Public Shared Function GetString103() As String
            Return "version: "
        End Function

        ' Parselscpu: lscpu; the model name is the Processor's Name, the maximum clock both its clock speeds
        Public Shared Function GetString104() As String
            Return "Model name:"
        End Function

        Public Shared Function GetString105() As String
            ' lscpu prints this value with four decimals, as in "CPU max MHz: 4200.0000", which is
            ' 4200 MHz once parsed with a dot decimal separator.
            Return "CPU max MHz:"
        End Function

        Public Shared Function GetString106() As String
            Return "Model name:"
        End Function

        Public Shared Function GetString107() As String
            Return "L2:"
        End Function

        ' Parsedpkg: dpkg-query line 'name version arch install ok installed'
        Public Shared Function GetString108() As String
            Return "install ok installed"
        End Function

        Public Shared Function GetString109() As String
            ' The pattern is anchored at the line end and takes the spaces around the status with
            ' it. Removing the match from "bash 5.1 amd64 install ok installed" leaves "bash 5.1
            ' amd64".
            Return "\s*install ok installed\s*$"
        End Function

        ' Parserpm: skip the echoed rpm command
        Public Shared Function GetString110() As String
            ' The echoed rpm command holds "%{NAME}" and the other query tags, while the package
            ' lines rpm prints never contain "%{".
            Return "%{"
        End Function

        ' InstallCommand
        Public Shared Function GetString111() As String
            ' With a tool name appended, as in "command -v lshw", the shell prints the tool's path
            ' when it exists and nothing when it does not.
            Return "command -v "
        End Function

        Public Shared Function GetString112() As String
            Return "not found"
        End Function

        ' Linux distributions (matched in lower case against /etc/os-release)
        Public Shared Function GetString113() As String
            Return "Ubuntu"
        End Function

        Public Shared Function GetString114() As String
            Return "Alpine"
        End Function

        Public Shared Function GetString115() As String
            Return "Debian"
        End Function

        Public Shared Function GetString116() As String
            Return "Fedora"
        End Function

        Public Shared Function GetString117() As String
            Return "CentOS"
        End Function

        Public Shared Function GetString118() As String
            Return "SUSE"
        End Function

        Public Shared Function GetString119() As String
            Return "Red Hat"
        End Function

        Public Shared Function GetString120() As String
            ' The names are tried as substrings of the lower-cased file. An Ubuntu os-release also
            ' holds "ID_LIKE=debian", so both Ubuntu and Debian can be found in it, and the order
            ' in which names are tried decides the result.
            Return "Arch"
        End Function

        ' Package installation commands per distribution
        Public Shared Function GetString121() As String
            ' apt-get check only verifies the package database and installs nothing, so it can
            ' test whether apt-get runs with the present rights.
            Return "apt-get check"
        End Function

        Public Shared Function GetString122() As String
            ' Terminal type names. Under "xterm" programs may send colour and cursor escapes
            ' (matched by GetString184); under "dumb" (GetString132) most programs leave them out.
            Return "xterm"
        End Function

        Public Shared Function GetString123() As String
            Return "apt-get update"
        End Function

        Public Shared Function GetString124() As String
            Return "[sudo] password for"
        End Function

        Public Shared Function GetString125() As String
            Return "is not in the sudoers file"
        End Function

        Public Shared Function GetString126() As String
            ' These are sudo's password prompt and its two refusal messages. Finding a refusal in
            ' the output means sudo cannot be used for that user.
            Return "may not run sudo"
        End Function

        Public Shared Function GetString127() As String
            ' The dash gives a full root login shell, with root's environment and PATH, rather
            ' than keeping the current user's.
            Return "su -"
        End Function

        Public Shared Function GetString128() As String
            Return "Response: "
        End Function

        Public Shared Function GetString129() As String
            Return "apt-get install -y "
        End Function

        Public Shared Function GetString130() As String
            Return "Output: "
        End Function

        Public Shared Function GetString131() As String
            Return "apk add "
        End Function

        Public Shared Function GetString132() As String
            Return "dumb"
        End Function

        Public Shared Function GetString133() As String
            Return "sudo apt-get update"
        End Function

        Public Shared Function GetString134() As String
            ' Installs all three tools in one call; -y answers apt-get's confirmation so the
            ' command does not wait for input.
            Return "sudo apt-get install -y lshw dmidecode network-manager"
        End Function

        Public Shared Function GetString135() As String
            Return "sudo dnf install -y "
        End Function

        Public Shared Function GetString136() As String
            ' The trailing space leaves room for package names. With none appended, dnf upgrade
            ' and yum update (GetString138) act on every installed package.
            Return "sudo dnf upgrade -y "
        End Function

        Public Shared Function GetString137() As String
            Return "sudo yum install -y "
        End Function

        Public Shared Function GetString138() As String
            Return "sudo yum update -y "
        End Function

        Public Shared Function GetString139() As String
            Return "sudo zypper --non-interactive install "
        End Function

        Public Shared Function GetString140() As String
            ' --non-interactive makes zypper take default answers instead of waiting for input
            ' that an unattended session cannot give.
            Return "sudo zypper --non-interactive update "
        End Function

        Public Shared Function GetString141() As String
            Return "sudo yum makecache"
        End Function

        Public Shared Function GetString142() As String
            Return "sudo yum install -y "
        End Function

        Public Shared Function GetString143() As String
            Return "sudo pacman -Sy"
        End Function

        Public Shared Function GetString144() As String
            ' pacman -Sy refreshes the package lists (GetString143), and --noconfirm skips the
            ' prompt of the install that follows.
            Return "sudo pacman -S --noconfirm "
        End Function

        ' chage -l date formats
        Public Shared Function GetString145() As String
            Return "MMM dd, yyyy"
        End Function

        Public Shared Function GetString146() As String
            ' "dd" needs a two-digit day while "d" also takes one digit. Trying both formats
            ' covers a day written with or without a leading zero.
            Return "MMM d, yyyy"
        End Function

        ' Credential type of SSH logins (stored encrypted in IAT_Credential.tpy)
        Public Shared Function GetString147() As String
            Return "SSH"
        End Function

        ' TabVar codes/fields read by the scan (see SCHEMA-requests.md)
        Public Shared Function GetString148() As String
            Return "SNMPV3"
        End Function

        Public Shared Function GetString149() As String
            Return "SCAN_RANGE"
        End Function

        Public Shared Function GetString150() As String
            Return "IP"
        End Function

        Public Shared Function GetString151() As String
            Return "No IP range to scan"
        End Function

        Public Shared Function GetString152() As String
            ' The leading space lets this text follow a prefix such as a host or time stamp, and
            ' the trailing space separates it from the value placed after it.
            Return " Scanning range "
        End Function

        Public Shared Function GetString153() As String
            Return "SCAN_OPTION"
        End Function

        Public Shared Function GetString154() As String
            Return "SUBNET"
        End Function

        Public Shared Function GetString155() As String
            Return " Checking host "
        End Function

        Public Shared Function GetString156() As String
            Return "SSH_HOST"
        End Function

        ' WHERE fragment for GetComputerIP
        Public Shared Function GetString157() As String
            Return "IPAddress = '"
        End Function

        Public Shared Function GetString158() As String
            ' Placed around a value, these two give "IPAddress = 'value'", with the single quotes
            ' around the value.
            Return "'"
        End Function

        Public Shared Function GetString159() As String
            Return "SSH_PORT"
        End Function

        ' SSH inventory commands
        Public Shared Function GetString160() As String
            Return "cat /etc/os-release"
        End Function

        Public Shared Function GetString161() As String
            Return " SSH connected"
        End Function

        Public Shared Function GetString162() As String
            Return " Linux distribution: "
        End Function

        Public Shared Function GetString163() As String
            ' Prepended to a command, so "sudo " + "lshw" runs "sudo lshw".
            Return "sudo "
        End Function

        Public Shared Function GetString164() As String
            ' export sets the C locale for the rest of that shell session, so later commands print
            ' English labels and dot decimals. The prefix form in GetString181 affects one command
            ' only.
            Return "export LC_ALL=C"
        End Function

        Public Shared Function GetString165() As String
            ' In VB the doubled quotes become single ones, so awk receives $7~"sh$". For each user
            ' whose login shell ends in "sh" it prints the name, uid and home directory, separated
            ' by spaces.
            Return "getent passwd | awk -F: '$7~""sh$""{print $1,$3,$6}'"
        End Function

        Public Shared Function GetString166() As String
            Return "chage -l "
        End Function

        Public Shared Function GetString167() As String
            ' Appended to "chage -l " + user. awk splits "Last password change : date" on ": ", so
            ' $2 is the date; xargs -I passes the whole line as one argument to date, which prints
            ' epoch seconds. A value date cannot read, such as "never", leaves stdout empty.
            Return " | awk -F': ' '/^Last password change/{print $2}' | xargs -I{} date -d {} +%s"
        End Function

        Public Shared Function GetString168() As String
            Return "lshw"
        End Function

        Public Shared Function GetString169() As String
            Return "hostnamectl"
        End Function

        Public Shared Function GetString170() As String
            Return "dmidecode"
        End Function

        Public Shared Function GetString171() As String
            ' dmidecode reads firmware tables, which normally needs root, so this command is
            ' usually run through sudo.
            Return "dmidecode -t system"
        End Function

        Public Shared Function GetString172() As String
            ' Trace: s=90061 prints 1 day (90061/86400), 3661/3600 → 01 hours, 61/60 → 01 minutes
            ' and 01 seconds, giving "1.01:01:01". This d.hh:mm:ss shape is one that
            ' TimeSpan.Parse accepts.
            Return "awk '{s=int($1); printf ""%d.%02d:%02d:%02d\n"", s/86400, s%86400/3600, s%3600/60, s%60}' /proc/uptime"
        End Function

        Public Shared Function GetString173() As String
            Return "c"
        End Function

        ' lshw writes a size of 1000 GB or more as (NTB) only when it is a whole N TB: sed gives the (N000GB) that ExtractGBValue reads
        Public Shared Function GetString179() As String
            ' Without the g flag, sed changes only the first match on each line. A fractional size
            ' such as "(1.5TB)" does not fit [0-9]+TB and passes through unchanged.
            Return "lshw -class disk | sed -E 's/\(([0-9]+)TB\)/(\1000GB)/'"
        End Function

        Public Shared Function GetString180() As String
            Return "lscpu"
        End Function

        Public Shared Function GetString181() As String
            Return "LC_ALL=C lscpu"
        End Function

        Public Shared Function GetString182() As String
            Return "lshw -class display"
        End Function

        Public Shared Function GetString183() As String
            ' Columns come in the order given: source, size, avail, used, pcent, target. In
            ' "/dev/sda1 1000M 400M 600M 60% /" the third field (400) is the free space, the
            ' fourth (600) is the used space, and the percent carries a % sign.
            Return "df -BM --output=source,size,avail,used,pcent,target"
        End Function

        ' Regex: terminal escape sequences
        Public Shared Function GetString184() As String
            ' The first alternative matches control sequences such as ESC[0m or ESC[?2004h, and
            ' the second matches ESC]...BEL title sequences. Removing every match leaves plain
            ' output text.
            Return "\x1B\[[0-9;?]*[A-Za-z]|\x1B\][^\x07]*\x07"
        End Function

        Public Shared Function GetString185() As String
            Return "systemctl"
        End Function

        Public Shared Function GetString186() As String
            ' --all also lists inactive units, and --no-pager stops systemctl from waiting on a
            ' pager when it is run in a terminal.
            Return "systemctl list-units --type=service --all --no-pager"
        End Function

        Public Shared Function GetString187() As String
            Return "ps"
        End Function

        Public Shared Function GetString188() As String
            ' The trailing '=' on each field removes ps's header line. rss is in KiB, so "10240
            ' name" means 10 MiB.
            Return "ps -eo rss=,comm="
        End Function

        Public Shared Function GetString189() As String
            Return "Debian"
        End Function

        Public Shared Function GetString190() As String
            Return "dpkg-query"
        End Function

        Public Shared Function GetString191() As String
            Return "dpkg"
        End Function

        Public Shared Function GetString192() As String
            Return "apt"
        End Function

        Public Shared Function GetString193() As String
            Return "apt-get"
        End Function

        Public Shared Function GetString194() As String
            ' dpkg-query expands ${Status} to "install ok installed" for an installed package,
            ' which is what GetString108 and GetString109 look for. The \n is expanded by
            ' dpkg-query itself.
            Return "dpkg-query -W -f='${Package} ${Version} ${Architecture} ${Status}\n'"
        End Function

        Public Shared Function GetString195() As String
            Return "rpm"
        End Function

        Public Shared Function GetString196() As String
            ' rpm prints no install status, and version and release are joined by a hyphen, so
            ' "name 5.1-2 arch" holds both in its second field.
            Return "rpm -qa --qf '%{NAME} %{VERSION}-%{RELEASE} %{ARCH}\n'"
        End Function

        Public Shared Function GetString197() As String
            Return "nmcli"
        End Function

        Public Shared Function GetString198() As String
            Return "NetworkManager"
        End Function

        Public Shared Function GetString199() As String
            ' --now starts NetworkManager at once as well as enabling it at boot, so nmcli can
            ' answer within the same session.
            Return "sudo systemctl enable --now NetworkManager"
        End Function

        Public Shared Function GetString200() As String
            ' On Debian-family systems the package is named "network-manager", while the service
            ' and program are "NetworkManager" (GetString198) and "nmcli".
            Return "network-manager"
        End Function

        Public Shared Function GetString201() As String
            ' Piping through cat means nmcli writes to a pipe rather than a terminal, so it prints
            ' plain text and does not start a pager.
            Return "nmcli device show | cat"
        End Function

        Public Shared Function GetString202() As String
            Return "SSH inventory completed"
        End Function

        Public Shared Function GetString203() As String
            Return " SSH error for user "
        End Function

        Public Shared Function GetString204() As String
            Return ": "
        End Function

        ' SNMP scan messages
        Public Shared Function GetString205() As String
            Return " SNMP v2c scan with community "
        End Function

        Public Shared Function GetString206() As String
            Return " on "
        End Function

        Public Shared Function GetString207() As String
            Return " SNMP answer with community "
        End Function

        Public Shared Function GetString208() As String
            ' The text records a retry with v1 using the same community after v2c got no answer.
            Return " No SNMP v2c answer, trying v1 with community "
        End Function

        Public Shared Function GetString209() As String
            Return " SNMP v3 scan with user "
        End Function

        Public Shared Function GetString210() As String
            Return " on host "
        End Function

        ' SNMP v3 authentication value 'AUTH|..|algorithm|..|password'
        Public Shared Function GetString211() As String
            Return "AUTH"
        End Function

        Public Shared Function GetString212() As String
            Return "MD5"
        End Function

        Public Shared Function GetString213() As String
            Return "SHA1"
        End Function

        Public Shared Function GetString214() As String
            Return "SHA256"
        End Function

        Public Shared Function GetString215() As String
            Return "SHA384"
        End Function

        Public Shared Function GetString216() As String
            ' SNMP v3 authentication algorithm names, compared as whole values against the
            ' algorithm field of the AUTH value.
            Return "SHA512"
        End Function

        ' SNMP v3 privacy value 'PRIV|..|algorithm|..|password'
        Public Shared Function GetString217() As String
            Return "PRIV"
        End Function

        Public Shared Function GetString218() As String
            Return "AES"
        End Function

        Public Shared Function GetString219() As String
            Return "DES"
        End Function

        Public Shared Function GetString220() As String
            ' In SNMP v3 user-based security, plain AES means the 128-bit cipher, and AES256 names
            ' the 256-bit one.
            Return "AES256"
        End Function

        ' SNMP results (values as the SNMP libraries print them)
        Public Shared Function GetString221() As String
            Return "SNMP error in response"
        End Function

        Public Shared Function GetString222() As String
            Return "NoSuchObject"
        End Function

        Public Shared Function GetString223() As String
            Return "NoSuchInstance"
        End Function

        Public Shared Function GetString224() As String
            Return "{0}: {1}"
        End Function

        Public Shared Function GetString225() As String
            Return " SNMP error: "
        End Function

        Public Shared Function GetString226() As String
            Return "EndOfMibView"
        End Function

        Public Shared Function GetString228() As String
            Return "Null"
        End Function

        Public Shared Function GetString229() As String
            ' String.Format fills {0}, {1} and {2} in order, so the arguments ("a", "b", "c")
            ' produce "a (b): c".
            Return "{0} ({1}): {2}"
        End Function

        Public Shared Function GetString230() As String
            Return "numeric"
        End Function

        Public Shared Function GetString231() As String
            Return " No SNMP answer for the processor OIDs"
        End Function

        ' Escape: SQL quote doubling
        Public Shared Function GetString232() As String
            ' Each single quote in a value is doubled, so "it's" becomes "it''s" and SQL reads it
            ' as one quote inside the literal.
            Return "''"
        End Function

        Public Shared Function GetString233() As String
            Return "SNMP host or community not valid"
        End Function

        Public Shared Function GetString234() As String
            Return " No SNMP answer from the host"
        End Function

        ' SNMPv2-MIB system group (requested with GETNEXT; the .0 forms are the instances)
        Public Shared Function GetString235() As String
            Return "1.3.6.1.2.1.1.2"
        End Function

        Public Shared Function GetString236() As String
            ' A GETNEXT on the column OID 1.3.6.1.2.1.1.2 returns its one instance
            ' 1.3.6.1.2.1.1.2.0, so both forms name the same value.
            Return "1.3.6.1.2.1.1.2.0"
        End Function

        Public Shared Function GetString237() As String
            ' With the trailing dot, only OIDs inside the enterprises subtree match. Cutting it
            ' from "1.3.6.1.4.1.9.1.1" leaves "9.1.1", whose first arc is the enterprise number.
            Return "1.3.6.1.4.1."
        End Function

        Public Shared Function GetString238() As String
            Return "1.3.6.1.2.1.1.5"
        End Function

        Public Shared Function GetString239() As String
            Return "1.3.6.1.2.1.1.5.0"
        End Function

        Public Shared Function GetString240() As String
            Return "1.3.6.1.2.1.1.1"
        End Function

        Public Shared Function GetString241() As String
            Return "1.3.6.1.2.1.1.1.0"
        End Function

        Public Shared Function GetString242() As String
            ' Without the dot a prefix test also accepts OIDs such as "1.3.6.1.4.10", which lie
            ' outside this subtree.
            Return "1.3.6.1.4.1"
        End Function

        Public Shared Function GetString243() As String
            Return "1.3.6.1.2.1.1.4"
        End Function

        Public Shared Function GetString244() As String
            Return "1.3.6.1.2.1.1.4.0"
        End Function

        Public Shared Function GetString245() As String
            Return "1.3.6.1.2.1.1.6"
        End Function

        Public Shared Function GetString246() As String
            Return "1.3.6.1.2.1.1.6.0"
        End Function

        Public Shared Function GetString247() As String
            Return "1.3.6.1.2.1.1.3"
        End Function

        Public Shared Function GetString248() As String
            ' sysUpTime is in TimeTicks, hundredths of a second, so 360000 ticks is one hour.
            Return "1.3.6.1.2.1.1.3.0"
        End Function

        ' Device classification (vendor from the OID table, words of sysDescr)
        Public Shared Function GetString249() As String
            Return "microsoft"
        End Function

        Public Shared Function GetString250() As String
            Return "Windows Server"
        End Function

        Public Shared Function GetString251() As String
            ' The search words are lower case, so they match only lower-cased vendor or
            ' description text, and a substring test also finds them inside longer words.
            Return "cisco"
        End Function

        Public Shared Function GetString252() As String
            ' The longer phrase is more specific than the single word of GetString251. If the word
            ' is tested first, text with the phrase also matches the word.
            Return "cisco ios"
        End Function

        Public Shared Function GetString253() As String
            Return "Router"
        End Function

        Public Shared Function GetString254() As String
            Return "vmware"
        End Function

        Public Shared Function GetString255() As String
            Return "Hypervisor"
        End Function

        Public Shared Function GetString256() As String
            Return "hewlett"
        End Function

        Public Shared Function GetString257() As String
            Return "procurve"
        End Function

        Public Shared Function GetString258() As String
            Return "Switch"
        End Function

        Public Shared Function GetString259() As String
            Return "linux"
        End Function

        Public Shared Function GetString260() As String
            Return "ubuntu"
        End Function

        Public Shared Function GetString261() As String
            Return "debian"
        End Function

        Public Shared Function GetString262() As String
            Return "Linux"
        End Function

        Public Shared Function GetString263() As String
            Return "windows"
        End Function

        Public Shared Function GetString264() As String
            Return "win32"
        End Function

        Public Shared Function GetString265() As String
            ' These two phrases are the hardware and software parts of the description text that
            ' Windows SNMP agents report.
            Return "hardware: intel64"
        End Function

        Public Shared Function GetString266() As String
            Return "software: windows"
        End Function

        Public Shared Function GetString267() As String
            Return "Windows"
        End Function

        Public Shared Function GetString268() As String
            Return "printer"
        End Function

        Public Shared Function GetString269() As String
            Return "laserjet"
        End Function

        Public Shared Function GetString270() As String
            Return "jetdirect"
        End Function

        Public Shared Function GetString271() As String
            Return "officejet"
        End Function

        Public Shared Function GetString272() As String
            Return "mfp"
        End Function

        Public Shared Function GetString273() As String
            Return "Printer"
        End Function

        Public Shared Function GetString274() As String
            Return "smart-ups"
        End Function

        Public Shared Function GetString275() As String
            Return "UPS"
        End Function

        Public Shared Function GetString276() As String
            Return "fortigate"
        End Function

        Public Shared Function GetString277() As String
            Return "Firewall"
        End Function

        Public Shared Function GetString278() As String
            Return "switch"
        End Function

        Public Shared Function GetString279() As String
            ' "switch" also occurs inside longer words such as "switching", since matching is by
            ' substring.
            Return "catalyst"
        End Function

        Public Shared Function GetString280() As String
            Return "Network Switch"
        End Function

        Public Shared Function GetString281() As String
            Return "aruba"
        End Function

        Public Shared Function GetString282() As String
            Return "netgear"
        End Function

        Public Shared Function GetString283() As String
            Return "synology"
        End Function

        Public Shared Function GetString284() As String
            Return "qnap"
        End Function

        Public Shared Function GetString285() As String
            Return "NAS"
        End Function

        Public Shared Function GetString286() As String
            Return "wireless"
        End Function

        Public Shared Function GetString287() As String
            Return "access point"
        End Function

        Public Shared Function GetString288() As String
            Return " SNMP value not available"
        End Function

        ' WHERE fragment for AlreadyExist(TableList.Smnp, ...) on Smnp_Oid
        Public Shared Function GetString289() As String
            Return "Name LIKE '"
        End Function

        Public Shared Function GetString290() As String
            ' Together the fragments give "Name LIKE 'x' AND Id_device = 'y'". Without % or _ in
            ' x, LIKE matches x exactly; if x holds % or _, those act as wildcards.
            Return "' AND Id_device = '"
        End Function

        ' MIB.Type of override OIDs
        Public Shared Function GetString291() As String
            Return "memory"
        End Function

        Public Shared Function GetString292() As String
            Return "processor"
        End Function

        Public Shared Function GetString293() As String
            ' These type names are stored lower case. "memory" has the same text as the lshw
            ' section name of GetString38.
            Return "interface"
        End Function

        ' HOST-RESOURCES-MIB hrMemorySize
        Public Shared Function GetString294() As String
            Return "1.3.6.1.2.1.25.2.2"
        End Function

        Public Shared Function GetString295() As String
            ' ifNumber holds the count of network interfaces the agent reports in its ifTable.
            Return "1.3.6.1.2.1.2.1"
        End Function

        ' ConsoleLog type
        Public Shared Function GetString296() As String
            Return "SNMP"
        End Function

        ' Licence server address (+ key); LICENCE_URL overrides it
        Public Shared Function GetString299() As String
            Dim url As String = Environment.GetEnvironmentVariable("LICENCE_URL")
            If Not String.IsNullOrEmpty(url) Then Return url
            ' An empty LICENCE_URL counts as unset. A set one replaces the whole address, query
            ' key included, so it needs the same ending if text is appended after it.
            Return "https://licence.invalid/check?mail="
        End Function

        ' VerificaKey
        Public Shared Function GetString300() As String
            Return "LICENCE"
        End Function

        Public Shared Function GetString301() As String
            Return "LAST_CHECK"
        End Function

        Public Shared Function GetString302() As String
            Return " Licence server not reachable"
        End Function

        Public Shared Function GetString303() As String
            Return "Licence server not reachable"
        End Function

        Public Shared Function GetString304() As String
            ' Lower-case "null" is the JSON null literal, which differs from the SNMP "Null" of
            ' GetString228.
            Return "null"
        End Function

        ' More system OIDs: sysServices, hrSystemUptime, hrSystemDate, hrSystemNumUsers, hrSystemProcesses
        Public Shared Function GetString305() As String
            ' sysServices is a sum of 2^(L-1) for each layer L served; layers 4 and 7 give 8 + 64
            ' = 72.
            Return "1.3.6.1.2.1.1.7"
        End Function

        Public Shared Function GetString306() As String
            Return "1.3.6.1.2.1.25.1.1"
        End Function

        Public Shared Function GetString307() As String
            ' hrSystemDate is a DateAndTime octet string of 8 or 11 bytes, not readable text.
            Return "1.3.6.1.2.1.25.1.2"
        End Function

        Public Shared Function GetString308() As String
            Return "1.3.6.1.2.1.25.1.5"
        End Function

        Public Shared Function GetString309() As String
            Return "1.3.6.1.2.1.25.1.6"
        End Function

        ' UCD-SNMP-MIB memory: total/available real, total/available swap
        Public Shared Function GetString310() As String
            ' The UCD memory values are in kilobytes, so 8388608 is 8 GiB.
            Return "1.3.6.1.4.1.2021.4.5"
        End Function

        Public Shared Function GetString311() As String
            Return "1.3.6.1.4.1.2021.4.6"
        End Function

        Public Shared Function GetString312() As String
            Return "1.3.6.1.4.1.2021.4.3"
        End Function

        Public Shared Function GetString313() As String
            Return "1.3.6.1.4.1.2021.4.4"
        End Function

        ' HP memory total/free
        Public Shared Function GetString314() As String
            Return "1.3.6.1.4.1.11.2.14.11.5.1.1.2.1.1.1.5"
        End Function

        Public Shared Function GetString315() As String
            Return "1.3.6.1.4.1.11.2.14.11.5.1.1.2.1.1.1.6"
        End Function

        ' OverrideMibOID: OID that takes an index
        Public Shared Function GetString316() As String
            ' The index is joined after a dot: base + "." + index.
            Return "."
        End Function

        ' IF-MIB ifTable: ifDescr, ifType, ifMtu, ifSpeed, ifPhysAddress, ifAdminStatus, ifOperStatus, ifInOctets, ifOutOctets
        Public Shared Function GetString317() As String
            ' The trailing dot lets an ifIndex be appended directly: "1.3.6.1.2.1.2.2.1.2." + "2"
            ' is the ifDescr of interface 2.
            Return "1.3.6.1.2.1.2.2.1.2."
        End Function

        Public Shared Function GetString318() As String
            Return "1.3.6.1.2.1.2.2.1.3."
        End Function

        Public Shared Function GetString319() As String
            Return "1.3.6.1.2.1.2.2.1.4."
        End Function

        Public Shared Function GetString320() As String
            ' ifSpeed is in bits per second and stops at 4294967295. The status columns use 1 for
            ' up, 2 for down and 3 for testing, and the octet counters wrap at 2^32.
            Return "1.3.6.1.2.1.2.2.1.5."
        End Function

        Public Shared Function GetString321() As String
            Return "1.3.6.1.2.1.2.2.1.6."
        End Function

        Public Shared Function GetString322() As String
            Return "1.3.6.1.2.1.2.2.1.7."
        End Function

        Public Shared Function GetString323() As String
            Return "1.3.6.1.2.1.2.2.1.8."
        End Function

        Public Shared Function GetString324() As String
            Return "1.3.6.1.2.1.2.2.1.10."
        End Function

        Public Shared Function GetString325() As String
            Return "1.3.6.1.2.1.2.2.1.16."
        End Function

        ' hrStorageTable: descr, size, used
        Public Shared Function GetString326() As String
            ' Size and used count allocation units (column .4 of the same table). 1000 units of
            ' 4096 bytes are 4,096,000 bytes.
            Return "1.3.6.1.2.1.25.2.3.1.3."
        End Function

        Public Shared Function GetString327() As String
            Return "1.3.6.1.2.1.25.2.3.1.5."
        End Function

        Public Shared Function GetString328() As String
            Return "1.3.6.1.2.1.25.2.3.1.6."
        End Function

        ' HP fan condition / speed
        Public Shared Function GetString329() As String
            ' These carry no trailing dot, unlike the table prefixes around them, so an index
            ' needs the "." of GetString316 before it.
            Return "1.3.6.1.4.1.232.6.2.6.7.1.4"
        End Function

        Public Shared Function GetString330() As String
            Return "1.3.6.1.4.1.232.6.2.6.7.1.9"
        End Function

        ' Printer-MIB supplies: description, level
        Public Shared Function GetString331() As String
            ' The fixed ".1." is the printer device index, and a supply index follows it. The
            ' level can be -1 (other), -2 (unknown) or -3 (some remaining).
            Return "1.3.6.1.2.1.43.11.1.1.6.1."
        End Function

        Public Shared Function GetString332() As String
            Return "1.3.6.1.2.1.43.11.1.1.9.1."
        End Function

        ' hrDeviceTable: descr, status
        Public Shared Function GetString333() As String
            Return "1.3.6.1.2.1.25.3.2.1.3."
        End Function

        Public Shared Function GetString334() As String
            ' hrDeviceStatus is 1 for unknown, 2 for running, 3 for warning, 4 for testing and 5
            ' for down.
            Return "1.3.6.1.2.1.25.3.2.1.5."
        End Function

        ' hrProcessorLoad
        Public Shared Function GetString335() As String
            ' The load is a whole percentage from 0 to 100, averaged over the last minute, for
            ' each processor's device index.
            Return "1.3.6.1.2.1.25.3.3.1.2."
        End Function

        ' HP CPU load
        Public Shared Function GetString336() As String
            Return "1.3.6.1.4.1.11.2.14.11.5.1.9.6.1."
        End Function

        ' hrDiskStorageTable: access, media, removable, capacity
        Public Shared Function GetString337() As String
            Return "1.3.6.1.2.1.25.3.6.1.1."
        End Function

        Public Shared Function GetString338() As String
            Return "1.3.6.1.2.1.25.3.6.1.2."
        End Function

        Public Shared Function GetString339() As String
            Return "1.3.6.1.2.1.25.3.6.1.3."
        End Function

        Public Shared Function GetString340() As String
            ' Access is 1 for read-write and 2 for read-only; removable is 1 for true and 2 for
            ' false; capacity is in kilobytes.
            Return "1.3.6.1.2.1.25.3.6.1.4."
        End Function

    End Class

End Namespace
