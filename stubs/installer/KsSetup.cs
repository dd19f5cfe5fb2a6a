// Stand-in installer for KsUpdate runs: appends the arguments it was started with to $KSU_INSTALLER_LOG (default /tmp/ksu-installer.log).
class KsSetup
{
    static void Main(string[] args)
    {
        System.IO.File.AppendAllText(System.Environment.GetEnvironmentVariable("KSU_INSTALLER_LOG") ?? "/tmp/ksu-installer.log", string.Join(" ", args) + "\n");
    }
}
