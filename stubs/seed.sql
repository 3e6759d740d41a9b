-- Sample rows for a first run: an administrator with the backups and upgrades role, a user without
-- it, the system settings (the proxy is the maker's site stand-in), the backup settings (the backup
-- account is a local account of this machine, which the start command makes) and an AD domain that
-- the LDAP stand-in serves (PSDOMAIN\psbackup as the backup account is checked against it).
INSERT INTO [Users] (UserID, FirstName, Surname) VALUES ('PSDOMAIN\admin', 'Site', 'Administrator');
INSERT INTO [Users] (UserID, FirstName, Surname) VALUES ('PSDOMAIN\auditor', 'Audit', 'User');
INSERT INTO [SecurityAdminRoles] (UserID, RoleName) VALUES ('PSDOMAIN\admin', 'PS Backups and Upgrades');
INSERT INTO [SystemSettings] (ProxyServer, ProxyUserName, ProxyPassword, PassiveNode, CSSStyling) VALUES ('http://127.0.0.1:3128', '', '', 0, 'body { font-family: Arial, sans-serif; font-size: 13px; }');
INSERT INTO [BackupSettings] (BackupFilePath, BackupsToKeep, BackupUserName, BackupPassword, ExcludeDBBackup, PerformBackupBeforeUpgrade) VALUES ('/srv/upgrade/backups', 3, 'LOCAL\psbackup', 'Backup-Pass1', 0, 1);
INSERT INTO [ADDomains] (NetBIOSName, FQDN, LDAP) VALUES ('PSDOMAIN', '127.0.0.1:3890', 1);
