-- Local clinic database (cs2002) schema for galvaVo.
-- One CREATE TABLE per table the jobs read or write. Dated tables (ch<yyyyMM>, jr<yyyyMM>, ...)
-- are written once under their prefix (`ch`, `jr`, ...). TableCreate finds a definition by the exact
-- name, else by the name without its trailing digits, and puts the real name in its place.

-- Settings: kwamok '00' = WSREC.SetupNNN, '01'..'04' = per site values.
CREATE TABLE IF NOT EXISTS `setup` (
  `su_kwamok` VARCHAR(2) NOT NULL DEFAULT '',
  `su_no` VARCHAR(30) NOT NULL DEFAULT '',
  `su_value` TEXT,
  PRIMARY KEY (`su_kwamok`, `su_no`)
) DEFAULT CHARSET=utf8mb4;

-- Option list: one row per (group, member), REPLACE '999'/'999', 'PDS' rows.
CREATE TABLE IF NOT EXISTS `baselist` (
  `bl_gubun` VARCHAR(50) NOT NULL DEFAULT '',
  `bl_code` VARCHAR(50) NOT NULL DEFAULT '',
  `bl_myung` VARCHAR(255) NOT NULL DEFAULT '',
  `bl_etc1` VARCHAR(255) NOT NULL DEFAULT '',
  `bl_etc2` VARCHAR(255) NOT NULL DEFAULT '',
  `bl_etc3` VARCHAR(255) NOT NULL DEFAULT '',
  PRIMARY KEY (`bl_gubun`, `bl_code`)
) DEFAULT CHARSET=utf8mb4;

-- Workstations, one row per computer name (upper case). computer_etc1 = last seen time text.
CREATE TABLE IF NOT EXISTS `computer` (
  `computer_name` VARCHAR(100) NOT NULL DEFAULT '',
  `computer_uname` VARCHAR(100) NOT NULL DEFAULT '',
  `computer_bigo` VARCHAR(20) NOT NULL DEFAULT '',
  `computer_ip` VARCHAR(50) NOT NULL DEFAULT '',
  `computer_port` VARCHAR(10) NOT NULL DEFAULT '',
  `computer_etc1` VARCHAR(20) NOT NULL DEFAULT '',
  `computer_etc2` VARCHAR(50) NOT NULL DEFAULT '',
  `computer_etc3` VARCHAR(50) NOT NULL DEFAULT '',
  `computer_winversion` VARCHAR(50) NOT NULL DEFAULT '',
  `computer_framework` VARCHAR(255) NOT NULL DEFAULT '',
  `computer_buildversion` VARCHAR(50) NOT NULL DEFAULT '',
  `computer_versionname` VARCHAR(50) NOT NULL DEFAULT '',
  `computer_excludingmessages` VARCHAR(1) NOT NULL DEFAULT '',
  PRIMARY KEY (`computer_name`)
) DEFAULT CHARSET=utf8mb4;

-- Program versions installed per computer (versions 'V' + 8 digits). puc_date = when that version was installed.
CREATE TABLE IF NOT EXISTS `proupdateclient` (
  `puc_gubun` VARCHAR(3) NOT NULL DEFAULT '',
  `puc_yoyangkiho` VARCHAR(10) NOT NULL DEFAULT '',
  `puc_computername` VARCHAR(100) NOT NULL DEFAULT '',
  `puc_version` VARCHAR(20) NOT NULL DEFAULT '',
  `puc_date` DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  `puc_uname` VARCHAR(100) NOT NULL DEFAULT '',
  `puc_convversion` VARCHAR(20) NOT NULL DEFAULT '',
  `puc_etc1` VARCHAR(50) NOT NULL DEFAULT '',
  `puc_etc2` VARCHAR(50) NOT NULL DEFAULT '',
  `puc_etc3` VARCHAR(50) NOT NULL DEFAULT '',
  PRIMARY KEY (`puc_computername`, `puc_version`)
) DEFAULT CHARSET=utf8mb4;

-- Claim rows of the table maintenance jobs, one per job key. kcl_date = claim time.
CREATE TABLE IF NOT EXISTS `tablechecklog` (
  `kcl_version` VARCHAR(50) NOT NULL DEFAULT '',
  `kcl_computer` VARCHAR(100) NOT NULL DEFAULT '',
  `kcl_user` VARCHAR(50) NOT NULL DEFAULT '',
  `kcl_etc1` VARCHAR(10) NOT NULL DEFAULT '',
  `kcl_etc2` VARCHAR(50) NOT NULL DEFAULT '',
  `kcl_date` DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  PRIMARY KEY (`kcl_version`)
) DEFAULT CHARSET=utf8mb4;

-- Notices copied from the vendor server (the code's own CREATE and ALTER give this shape).
CREATE TABLE IF NOT EXISTS `nt` (
  `nt_ymd` VARCHAR(8) NOT NULL,
  `nt_time` VARCHAR(8) NOT NULL,
  `nt_title` VARCHAR(255) DEFAULT ' ',
  `nt_neyong` TEXT,
  `nt_gubun` CHAR(1) DEFAULT ' ',
  `nt_exe` VARCHAR(60) DEFAULT ' ',
  `nt_notice` TEXT,
  `nt_index` VARCHAR(1) DEFAULT '0',
  `nt_filename` VARCHAR(255) DEFAULT ' ',
  `nt_fileetc` VARCHAR(255) DEFAULT ' ',
  `nt_etc1` VARCHAR(60) DEFAULT ' ',
  `nt_etc2` VARCHAR(60) DEFAULT ' ',
  `nt_etc3` VARCHAR(60) DEFAULT ' ',
  PRIMARY KEY (`nt_ymd`, `nt_time`),
  INDEX `ntIndex1` (`nt_index`, `nt_ymd`, `nt_time`)
) DEFAULT CHARSET=utf8mb4;

-- Doctors: valid from doctor_ymd until doctor_jungji (blank = no end), yyyyMMdd text.
CREATE TABLE IF NOT EXISTS `doctor` (
  `doctor_code` VARCHAR(10) NOT NULL DEFAULT '',
  `doctor_ymd` VARCHAR(8) NOT NULL DEFAULT '',
  `doctor_jungji` VARCHAR(8) NOT NULL DEFAULT '',
  `doctor_myung` VARCHAR(100) NOT NULL DEFAULT '',
  `doctor_name` VARCHAR(100) NOT NULL DEFAULT '',
  `doctor_kwamok` VARCHAR(10) NOT NULL DEFAULT '',
  `doctor_saup` VARCHAR(2) NOT NULL DEFAULT '',
  `doctor_meonheo` VARCHAR(50) NOT NULL DEFAULT '',
  `doctor_etc15` VARCHAR(50) NOT NULL DEFAULT '',
  PRIMARY KEY (`doctor_code`, `doctor_ymd`)
) DEFAULT CHARSET=utf8mb4;

-- Code table (departments '18..', wards '19..').
CREATE TABLE IF NOT EXISTS `kt` (
  `kt_code` VARCHAR(20) NOT NULL DEFAULT '',
  `kt_myung` VARCHAR(100) NOT NULL DEFAULT '',
  `kt_kita` VARCHAR(50) NOT NULL DEFAULT '',
  PRIMARY KEY (`kt_code`)
) DEFAULT CHARSET=utf8mb4;

-- Stations (index '1') and the wards of a station (index '2').
CREATE TABLE IF NOT EXISTS `bsbase` (
  `bsb_index` VARCHAR(2) NOT NULL DEFAULT '',
  `bsb_station` VARCHAR(10) NOT NULL DEFAULT '',
  `bsb_ward` VARCHAR(10) NOT NULL DEFAULT '',
  `bsb_stationname` VARCHAR(100) NOT NULL DEFAULT '',
  PRIMARY KEY (`bsb_index`, `bsb_station`, `bsb_ward`)
) DEFAULT CHARSET=utf8mb4;

-- Patients.
CREATE TABLE IF NOT EXISTS `wj` (
  `wj_chart` VARCHAR(20) NOT NULL DEFAULT '',
  `wj_suname` VARCHAR(100) NOT NULL DEFAULT '',
  `wj_jumin` VARCHAR(255) NOT NULL DEFAULT '',
  `wj_enctype` VARCHAR(10) NOT NULL DEFAULT '',
  `wj_fymd` VARCHAR(8) NOT NULL DEFAULT '',
  `wj_tel` VARCHAR(30) NOT NULL DEFAULT '',
  `wj_hptel` VARCHAR(30) NOT NULL DEFAULT '',
  `wj_post` VARCHAR(10) NOT NULL DEFAULT '',
  `wj_bunji` VARCHAR(255) NOT NULL DEFAULT '',
  `wj_juso` VARCHAR(255) NOT NULL DEFAULT '',
  PRIMARY KEY (`wj_chart`)
) DEFAULT CHARSET=utf8mb4;

-- Reservations.
CREATE TABLE IF NOT EXISTS `yk` (
  `yk_chart` VARCHAR(20) NOT NULL DEFAULT '',
  `yk_ykymd` VARCHAR(10) NOT NULL DEFAULT '',
  `yk_yktime` VARCHAR(8) NOT NULL DEFAULT '',
  `yk_gubun` VARCHAR(10) NOT NULL DEFAULT '',
  `yk_sayugubun` VARCHAR(2) NOT NULL DEFAULT ''
) DEFAULT CHARSET=utf8mb4;

-- Endoscopy reservations.
CREATE TABLE IF NOT EXISTS `endo` (
  `endo_chart` VARCHAR(20) NOT NULL DEFAULT '',
  `endo_ykymd` VARCHAR(10) NOT NULL DEFAULT '',
  `endo_yktime` VARCHAR(8) NOT NULL DEFAULT ''
) DEFAULT CHARSET=utf8mb4;

-- Admissions.
CREATE TABLE IF NOT EXISTS `it` (
  `it_chart` VARCHAR(20) NOT NULL DEFAULT '',
  `it_gubun` VARCHAR(2) NOT NULL DEFAULT '',
  `it_ibymd` VARCHAR(8) NOT NULL DEFAULT '',
  `it_teymd` VARCHAR(8) NOT NULL DEFAULT '',
  `it_bscode` VARCHAR(10) NOT NULL DEFAULT ''
) DEFAULT CHARSET=utf8mb4;

-- Privacy consent, by resident number.
CREATE TABLE IF NOT EXISTS `piinformation` (
  `pi_jumin` VARCHAR(255) NOT NULL DEFAULT '',
  PRIMARY KEY (`pi_jumin`)
) DEFAULT CHARSET=utf8mb4;

-- Messages between computers (me_time 'HH:mm:ss ffffff').
CREATE TABLE IF NOT EXISTS `me` (
  `me_auto` BIGINT NOT NULL AUTO_INCREMENT,
  `me_ymd` VARCHAR(8) NOT NULL DEFAULT '',
  `me_gubun` VARCHAR(2) NOT NULL DEFAULT '',
  `me_songsin` VARCHAR(100) NOT NULL DEFAULT '',
  `me_susin` VARCHAR(100) NOT NULL DEFAULT '',
  `me_time` VARCHAR(20) NOT NULL DEFAULT '',
  `me_neyong` TEXT,
  `me_chk` VARCHAR(1) NOT NULL DEFAULT '',
  `me_datagubun` VARCHAR(2) NOT NULL DEFAULT '',
  PRIMARY KEY (`me_auto`)
) DEFAULT CHARSET=utf8mb4;

-- Additional orders shown as alerts (ad_etc1 = 'Y'/'N' + computer names).
CREATE TABLE IF NOT EXISTS `addorder` (
  `ad_auto` INT NOT NULL AUTO_INCREMENT,
  `ad_index` VARCHAR(2) NOT NULL DEFAULT '',
  `ad_chart` VARCHAR(20) NOT NULL DEFAULT '',
  `ad_suname` VARCHAR(100) NOT NULL DEFAULT '',
  `ad_jinchal` VARCHAR(10) NOT NULL DEFAULT '',
  `ad_message` TEXT,
  `ad_etc1` TEXT,
  `ad_chk` VARCHAR(1) NOT NULL DEFAULT '',
  `ad_ymd` VARCHAR(8) NOT NULL DEFAULT '',
  `ad_indate` VARCHAR(14) NOT NULL DEFAULT '',
  `ad_bscode` VARCHAR(10) NOT NULL DEFAULT '',
  `ad_time` VARCHAR(20) NOT NULL DEFAULT '',
  PRIMARY KEY (`ad_auto`)
) DEFAULT CHARSET=utf8mb4;

-- SMS queue of the clinic.
CREATE TABLE IF NOT EXISTS `brsmslist` (
  `sms_auto` BIGINT NOT NULL AUTO_INCREMENT,
  `sms_saup` VARCHAR(2) NOT NULL DEFAULT '',
  `sms_num` INT NOT NULL DEFAULT 0,
  `sms_jogun` VARCHAR(2) NOT NULL DEFAULT '',
  `sms_jogun1` VARCHAR(2) NOT NULL DEFAULT '',
  `sms_sendymd` VARCHAR(14) NOT NULL DEFAULT '',
  `sms_reserve` VARCHAR(1) NOT NULL DEFAULT '',
  `sms_chart` VARCHAR(20) NOT NULL DEFAULT '',
  `sms_name` VARCHAR(100) NOT NULL DEFAULT '',
  `sms_hptel` VARCHAR(30) NOT NULL DEFAULT '',
  `sms_dup` INT NOT NULL DEFAULT 0,
  `sms_msg` TEXT,
  `sms_regymd` VARCHAR(14) NOT NULL DEFAULT '',
  `sms_sender` VARCHAR(100) NOT NULL DEFAULT '',
  `sms_sendtel` VARCHAR(30) NOT NULL DEFAULT '',
  `sms_click` VARCHAR(1) NOT NULL DEFAULT 'N',
  `sms_center` VARCHAR(1) NOT NULL DEFAULT 'N',
  `sms_etc1` VARCHAR(50) NOT NULL DEFAULT '',
  `sms_etc2` VARCHAR(50) NOT NULL DEFAULT '',
  PRIMARY KEY (`sms_auto`)
) DEFAULT CHARSET=utf8mb4;

-- Automatic SMS rules (sas_sendtime HHmm).
CREATE TABLE IF NOT EXISTS `smsautosend` (
  `sas_auto` BIGINT NOT NULL AUTO_INCREMENT,
  `sas_saup` VARCHAR(2) NOT NULL DEFAULT '',
  `sas_jogun` VARCHAR(2) NOT NULL DEFAULT '',
  `sas_jogun1` VARCHAR(2) NOT NULL DEFAULT '',
  `sas_type` VARCHAR(1) NOT NULL DEFAULT '',
  `sas_termday` INT NOT NULL DEFAULT 0,
  `sas_termhour` INT NOT NULL DEFAULT 0,
  `sas_sendtime` VARCHAR(4) NOT NULL DEFAULT '',
  `sas_msg` TEXT,
  `sas_sender` VARCHAR(100) NOT NULL DEFAULT '',
  `sas_sendtel` VARCHAR(30) NOT NULL DEFAULT '',
  `sas_etc1` VARCHAR(50) NOT NULL DEFAULT '',
  `sas_etc2` VARCHAR(50) NOT NULL DEFAULT '',
  `sas_etc3` VARCHAR(50) NOT NULL DEFAULT '',
  `sas_etc4` VARCHAR(50) NOT NULL DEFAULT '',
  `sas_etc5` VARCHAR(50) NOT NULL DEFAULT '',
  PRIMARY KEY (`sas_auto`)
) DEFAULT CHARSET=utf8mb4;

-- PACS access numbers of the orders.
CREATE TABLE IF NOT EXISTS `ak` (
  `ak_auto` BIGINT NOT NULL AUTO_INCREMENT,
  `ak_accessnumber` VARCHAR(64) NOT NULL DEFAULT '',
  `ak_saup` VARCHAR(2) NOT NULL DEFAULT '',
  `ak_weibgu` VARCHAR(1) NOT NULL DEFAULT '',
  `ak_chart` VARCHAR(20) NOT NULL DEFAULT '',
  `ak_yuhyung` VARCHAR(2) NOT NULL DEFAULT '',
  `ak_jinchal` VARCHAR(10) NOT NULL DEFAULT '',
  `ak_ymd` VARCHAR(8) NOT NULL DEFAULT '',
  `ak_dup` INT NOT NULL DEFAULT 0,
  `ak_jrauto` BIGINT NOT NULL DEFAULT 0,
  `ak_jyauto` BIGINT NOT NULL DEFAULT 0,
  `ak_linknumber` VARCHAR(64) NOT NULL DEFAULT '',
  PRIMARY KEY (`ak_auto`),
  INDEX `akIndex1` (`ak_accessnumber`)
) DEFAULT CHARSET=utf8mb4;

-- Chart orders per month: ch<yyyyMM>.
CREATE TABLE IF NOT EXISTS `ch` (
  `ch_auto` BIGINT NOT NULL AUTO_INCREMENT,
  `ch_saup` VARCHAR(2) NOT NULL DEFAULT '',
  `ch_weibgu` VARCHAR(1) NOT NULL DEFAULT '',
  `ch_chart` VARCHAR(20) NOT NULL DEFAULT '',
  `ch_yuhyung` VARCHAR(2) NOT NULL DEFAULT '',
  `ch_jinchal` VARCHAR(10) NOT NULL DEFAULT '',
  `ch_ymd` VARCHAR(8) NOT NULL DEFAULT '',
  `ch_jyauto` BIGINT NOT NULL DEFAULT 0,
  `ch_gdauto` BIGINT NOT NULL DEFAULT 0,
  `ch_gubun` VARCHAR(2) NOT NULL DEFAULT '',
  `ch_yscode` VARCHAR(20) NOT NULL DEFAULT '',
  `ch_myung` VARCHAR(255) NOT NULL DEFAULT '',
  `ch_dc` VARCHAR(1) NOT NULL DEFAULT '',
  `ch_etc12` VARCHAR(20) NOT NULL DEFAULT '',
  `ch_chk` VARCHAR(1) NOT NULL DEFAULT '',
  `ch_opdate` VARCHAR(14) NOT NULL DEFAULT '',
  `ch_opuser` VARCHAR(50) NOT NULL DEFAULT '',
  `ch_sutakchk` VARCHAR(1) NOT NULL DEFAULT '',
  `ch_submyung` VARCHAR(255) NOT NULL DEFAULT '',
  `ch_savechk` VARCHAR(1) NOT NULL DEFAULT '',
  PRIMARY KEY (`ch_auto`)
) DEFAULT CHARSET=utf8mb4;

-- Hanbang chart orders per month: hch<yyyyMM> (same shape as ch).
CREATE TABLE IF NOT EXISTS `hch` (
  `ch_auto` BIGINT NOT NULL AUTO_INCREMENT,
  `ch_saup` VARCHAR(2) NOT NULL DEFAULT '',
  `ch_weibgu` VARCHAR(1) NOT NULL DEFAULT '',
  `ch_chart` VARCHAR(20) NOT NULL DEFAULT '',
  `ch_yuhyung` VARCHAR(2) NOT NULL DEFAULT '',
  `ch_jinchal` VARCHAR(10) NOT NULL DEFAULT '',
  `ch_ymd` VARCHAR(8) NOT NULL DEFAULT '',
  `ch_jyauto` BIGINT NOT NULL DEFAULT 0,
  `ch_gdauto` BIGINT NOT NULL DEFAULT 0,
  `ch_gubun` VARCHAR(2) NOT NULL DEFAULT '',
  `ch_yscode` VARCHAR(20) NOT NULL DEFAULT '',
  `ch_myung` VARCHAR(255) NOT NULL DEFAULT '',
  `ch_dc` VARCHAR(1) NOT NULL DEFAULT '',
  `ch_etc12` VARCHAR(20) NOT NULL DEFAULT '',
  `ch_chk` VARCHAR(1) NOT NULL DEFAULT '',
  `ch_opdate` VARCHAR(14) NOT NULL DEFAULT '',
  `ch_opuser` VARCHAR(50) NOT NULL DEFAULT '',
  `ch_sutakchk` VARCHAR(1) NOT NULL DEFAULT '',
  `ch_submyung` VARCHAR(255) NOT NULL DEFAULT '',
  `ch_savechk` VARCHAR(1) NOT NULL DEFAULT '',
  PRIMARY KEY (`ch_auto`)
) DEFAULT CHARSET=utf8mb4;

-- Per month la<yyyyMM> (only touched by the maintenance jobs, no column is named by the code).
CREATE TABLE IF NOT EXISTS `la` (
  `la_auto` BIGINT NOT NULL AUTO_INCREMENT,
  `la_chart` VARCHAR(20) NOT NULL DEFAULT '',
  `la_ymd` VARCHAR(8) NOT NULL DEFAULT '',
  PRIMARY KEY (`la_auto`)
) DEFAULT CHARSET=utf8mb4;

-- Examination groups (05 = imaging).
CREATE TABLE IF NOT EXISTS `gd05` (
  `gd_auto` BIGINT NOT NULL AUTO_INCREMENT,
  `gd_jrauto` BIGINT NOT NULL DEFAULT 0,
  `gd_saup` VARCHAR(2) NOT NULL DEFAULT '',
  `gd_weibgu` VARCHAR(1) NOT NULL DEFAULT '',
  `gd_chart` VARCHAR(20) NOT NULL DEFAULT '',
  `gd_yuhyung` VARCHAR(2) NOT NULL DEFAULT '',
  `gd_jinchal` VARCHAR(10) NOT NULL DEFAULT '',
  `gd_ymd` VARCHAR(8) NOT NULL DEFAULT '',
  `gd_time` VARCHAR(6) NOT NULL DEFAULT '',
  `gd_gubun` VARCHAR(2) NOT NULL DEFAULT '',
  `gd_sebugubun` VARCHAR(2) NOT NULL DEFAULT '',
  `gd_chk` VARCHAR(1) NOT NULL DEFAULT '',
  `gd_jupymd` VARCHAR(8) NOT NULL DEFAULT '',
  `gd_juptime` VARCHAR(6) NOT NULL DEFAULT '',
  `gd_jupchk` VARCHAR(1) NOT NULL DEFAULT '',
  `gd_cymd` VARCHAR(14) NOT NULL DEFAULT '',
  `gd_ctime` VARCHAR(6) NOT NULL DEFAULT '',
  `gd_suname` VARCHAR(100) NOT NULL DEFAULT '',
  `gd_jumin` VARCHAR(255) NOT NULL DEFAULT '',
  `gd_birthday` VARCHAR(8) NOT NULL DEFAULT '',
  `gd_sex` VARCHAR(1) NOT NULL DEFAULT '',
  `gd_nai` VARCHAR(5) NOT NULL DEFAULT '',
  `gd_bscode` VARCHAR(10) NOT NULL DEFAULT '',
  `gd_erchk` VARCHAR(1) NOT NULL DEFAULT '',
  `gd_spchk` VARCHAR(1) NOT NULL DEFAULT '',
  `gd_snchk` VARCHAR(1) NOT NULL DEFAULT '',
  `gd_techk` VARCHAR(1) NOT NULL DEFAULT '',
  `gd_okchk` VARCHAR(1) NOT NULL DEFAULT '',
  `gd_chamgo` TEXT,
  `gd_jinryochk` VARCHAR(1) NOT NULL DEFAULT '',
  `gd_username` VARCHAR(50) NOT NULL DEFAULT '',
  `gd_jusername` VARCHAR(50) NOT NULL DEFAULT '',
  `gd_cusername` VARCHAR(50) NOT NULL DEFAULT '',
  `gd_etc1` VARCHAR(100) NOT NULL DEFAULT '',
  `gd_etc2` VARCHAR(100) NOT NULL DEFAULT '',
  `gd_etc3` VARCHAR(100) NOT NULL DEFAULT '',
  `gd_etc4` VARCHAR(100) NOT NULL DEFAULT '',
  `gd_etc5` VARCHAR(100) NOT NULL DEFAULT '',
  `gd_etc6` VARCHAR(100) NOT NULL DEFAULT '',
  `gd_etc7` VARCHAR(100) NOT NULL DEFAULT '',
  `gd_etc8` VARCHAR(100) NOT NULL DEFAULT '',
  `gd_etc9` VARCHAR(100) NOT NULL DEFAULT '',
  `gd_etc10` VARCHAR(100) NOT NULL DEFAULT '',
  `gd_dc` VARCHAR(1) NOT NULL DEFAULT '',
  `gd_progress` LONGTEXT,
  `gd_progressrtf` LONGTEXT,
  `gd_indate` VARCHAR(14) NOT NULL DEFAULT '',
  `gd_acdate` VARCHAR(14) NOT NULL DEFAULT '',
  `gd_opdate` VARCHAR(14) NOT NULL DEFAULT '',
  `gd_acuser` VARCHAR(50) NOT NULL DEFAULT '',
  `gd_opuser` VARCHAR(50) NOT NULL DEFAULT '',
  `gd_acsign` LONGBLOB NULL,
  `gd_opsign` LONGBLOB NULL,
  `gd_accert` TEXT,
  `gd_opcert` TEXT,
  PRIMARY KEY (`gd_auto`)
) DEFAULT CHARSET=utf8mb4;

-- Examination groups (09 = reading reports). The PACS save REPLACEs into `Gd09`.
CREATE TABLE IF NOT EXISTS `gd09` (
  `gd_auto` BIGINT NOT NULL AUTO_INCREMENT,
  `gd_jrauto` BIGINT NOT NULL DEFAULT 0,
  `gd_saup` VARCHAR(2) NOT NULL DEFAULT '',
  `gd_weibgu` VARCHAR(1) NOT NULL DEFAULT '',
  `gd_chart` VARCHAR(20) NOT NULL DEFAULT '',
  `gd_yuhyung` VARCHAR(2) NOT NULL DEFAULT '',
  `gd_jinchal` VARCHAR(10) NOT NULL DEFAULT '',
  `gd_ymd` VARCHAR(8) NOT NULL DEFAULT '',
  `gd_time` VARCHAR(6) NOT NULL DEFAULT '',
  `gd_gubun` VARCHAR(2) NOT NULL DEFAULT '',
  `gd_sebugubun` VARCHAR(2) NOT NULL DEFAULT '',
  `gd_chk` VARCHAR(1) NOT NULL DEFAULT '',
  `gd_jupymd` VARCHAR(8) NOT NULL DEFAULT '',
  `gd_juptime` VARCHAR(6) NOT NULL DEFAULT '',
  `gd_jupchk` VARCHAR(1) NOT NULL DEFAULT '',
  `gd_cymd` VARCHAR(14) NOT NULL DEFAULT '',
  `gd_ctime` VARCHAR(6) NOT NULL DEFAULT '',
  `gd_suname` VARCHAR(100) NOT NULL DEFAULT '',
  `gd_jumin` VARCHAR(255) NOT NULL DEFAULT '',
  `gd_birthday` VARCHAR(8) NOT NULL DEFAULT '',
  `gd_sex` VARCHAR(1) NOT NULL DEFAULT '',
  `gd_nai` VARCHAR(5) NOT NULL DEFAULT '',
  `gd_bscode` VARCHAR(10) NOT NULL DEFAULT '',
  `gd_erchk` VARCHAR(1) NOT NULL DEFAULT '',
  `gd_spchk` VARCHAR(1) NOT NULL DEFAULT '',
  `gd_snchk` VARCHAR(1) NOT NULL DEFAULT '',
  `gd_techk` VARCHAR(1) NOT NULL DEFAULT '',
  `gd_okchk` VARCHAR(1) NOT NULL DEFAULT '',
  `gd_chamgo` TEXT,
  `gd_jinryochk` VARCHAR(1) NOT NULL DEFAULT '',
  `gd_username` VARCHAR(50) NOT NULL DEFAULT '',
  `gd_jusername` VARCHAR(50) NOT NULL DEFAULT '',
  `gd_cusername` VARCHAR(50) NOT NULL DEFAULT '',
  `gd_etc1` VARCHAR(100) NOT NULL DEFAULT '',
  `gd_etc2` VARCHAR(100) NOT NULL DEFAULT '',
  `gd_etc3` VARCHAR(100) NOT NULL DEFAULT '',
  `gd_etc4` VARCHAR(100) NOT NULL DEFAULT '',
  `gd_etc5` VARCHAR(100) NOT NULL DEFAULT '',
  `gd_etc6` VARCHAR(100) NOT NULL DEFAULT '',
  `gd_etc7` VARCHAR(100) NOT NULL DEFAULT '',
  `gd_etc8` VARCHAR(100) NOT NULL DEFAULT '',
  `gd_etc9` VARCHAR(100) NOT NULL DEFAULT '',
  `gd_etc10` VARCHAR(100) NOT NULL DEFAULT '',
  `gd_dc` VARCHAR(1) NOT NULL DEFAULT '',
  `gd_progress` LONGTEXT,
  `gd_progressrtf` LONGTEXT,
  `gd_indate` VARCHAR(14) NOT NULL DEFAULT '',
  `gd_acdate` VARCHAR(14) NOT NULL DEFAULT '',
  `gd_opdate` VARCHAR(14) NOT NULL DEFAULT '',
  `gd_acuser` VARCHAR(50) NOT NULL DEFAULT '',
  `gd_opuser` VARCHAR(50) NOT NULL DEFAULT '',
  `gd_acsign` LONGBLOB NULL,
  `gd_opsign` LONGBLOB NULL,
  `gd_accert` TEXT,
  `gd_opcert` TEXT,
  PRIMARY KEY (`gd_auto`)
) DEFAULT CHARSET=utf8mb4;

-- Examination reservations.
CREATE TABLE IF NOT EXISTS `jd` (
  `jd_saup` VARCHAR(2) NOT NULL DEFAULT '',
  `jd_chart` VARCHAR(20) NOT NULL DEFAULT '',
  `jd_ymd` VARCHAR(8) NOT NULL DEFAULT '',
  `jd_yuhyung` VARCHAR(2) NOT NULL DEFAULT '',
  `jd_jinchal` VARCHAR(10) NOT NULL DEFAULT '',
  `jd_check` VARCHAR(1) NOT NULL DEFAULT '',
  `jd_boryu` VARCHAR(1) NOT NULL DEFAULT '',
  `jd_etc7` VARCHAR(10) NOT NULL DEFAULT '',
  `jd_sayu` VARCHAR(255) NOT NULL DEFAULT ''
) DEFAULT CHARSET=utf8mb4;

-- Reading reports (bre_num = yyyyMM + 4 digits).
CREATE TABLE IF NOT EXISTS `breport` (
  `bre_auto` BIGINT NOT NULL AUTO_INCREMENT,
  `bre_gdauto` BIGINT NOT NULL DEFAULT 0,
  `bre_jrauto` BIGINT NOT NULL DEFAULT 0,
  `bre_jyauto` BIGINT NOT NULL DEFAULT 0,
  `bre_num` VARCHAR(10) NOT NULL DEFAULT '',
  `bre_saup` VARCHAR(2) NOT NULL DEFAULT '',
  `bre_weibgu` VARCHAR(1) NOT NULL DEFAULT '',
  `bre_chart` VARCHAR(20) NOT NULL DEFAULT '',
  `bre_yuhyung` VARCHAR(2) NOT NULL DEFAULT '',
  `bre_jinchal` VARCHAR(10) NOT NULL DEFAULT '',
  `bre_ymd` VARCHAR(8) NOT NULL DEFAULT '',
  `bre_gubun` VARCHAR(2) NOT NULL DEFAULT '',
  `bre_sebugubun` VARCHAR(2) NOT NULL DEFAULT '',
  `bre_dup` INT NOT NULL DEFAULT 0,
  `bre_yscode` VARCHAR(20) NOT NULL DEFAULT '',
  `bre_myung` VARCHAR(255) NOT NULL DEFAULT '',
  `bre_suname` VARCHAR(100) NOT NULL DEFAULT '',
  `bre_jumin` VARCHAR(255) NOT NULL DEFAULT '',
  `bre_tel` VARCHAR(30) NOT NULL DEFAULT '',
  `bre_post` VARCHAR(10) NOT NULL DEFAULT '',
  `bre_juso` VARCHAR(255) NOT NULL DEFAULT '',
  `bre_result` LONGTEXT,
  `bre_balhangymd` VARCHAR(8) NOT NULL DEFAULT '',
  `bre_pandokjinchal` VARCHAR(100) NOT NULL DEFAULT '',
  `bre_meonheo` VARCHAR(50) NOT NULL DEFAULT '',
  `bre_docname` VARCHAR(100) NOT NULL DEFAULT '',
  `bre_username` VARCHAR(50) NOT NULL DEFAULT '',
  `bre_etc1` VARCHAR(100) NOT NULL DEFAULT '',
  `bre_etc2` VARCHAR(100) NOT NULL DEFAULT '',
  `bre_etc3` VARCHAR(100) NOT NULL DEFAULT '',
  `bre_etc4` VARCHAR(100) NOT NULL DEFAULT '',
  `bre_etc5` VARCHAR(100) NOT NULL DEFAULT '',
  `bre_dc` VARCHAR(1) NOT NULL DEFAULT '',
  `bre_indate` VARCHAR(14) NOT NULL DEFAULT '',
  `bre_opdate` VARCHAR(14) NOT NULL DEFAULT '',
  `bre_opuser` VARCHAR(50) NOT NULL DEFAULT '',
  `bre_opsign` LONGBLOB NULL,
  `bre_opcert` TEXT,
  PRIMARY KEY (`bre_auto`)
) DEFAULT CHARSET=utf8mb4;

-- DUR send list (the day job adds the indexes emrdlindex_00 and dlindex_00).
CREATE TABLE IF NOT EXISTS `durlist` (
  `dl_computer` VARCHAR(100) NOT NULL DEFAULT '',
  `dl_send` VARCHAR(1) NOT NULL DEFAULT '',
  `dl_ymd` VARCHAR(8) NOT NULL DEFAULT '',
  `dl_etc6` VARCHAR(10) NOT NULL DEFAULT '',
  `dl_etc7` VARCHAR(1) NOT NULL DEFAULT '0'
) DEFAULT CHARSET=utf8mb4;

-- Reports handed to K-Health (KHealthReportRepository.Save), read by pelnodexKHealth.exe.
CREATE TABLE IF NOT EXISTS `khealthreport` (
  `kh_auto` BIGINT NOT NULL AUTO_INCREMENT,
  `kh_organizationid` VARCHAR(20) NOT NULL DEFAULT '',
  `kh_patientid` VARCHAR(20) NOT NULL DEFAULT '',
  `kh_accessionnumber` VARCHAR(64) NOT NULL DEFAULT '',
  `kh_reportdoctor` VARCHAR(100) NOT NULL DEFAULT '',
  `kh_reportdate` VARCHAR(8) NOT NULL DEFAULT '',
  `kh_reporttime` VARCHAR(6) NOT NULL DEFAULT '',
  `kh_reportstatus` VARCHAR(20) NOT NULL DEFAULT '',
  `kh_conclusion` LONGTEXT,
  `kh_indate` DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  PRIMARY KEY (`kh_auto`)
) DEFAULT CHARSET=utf8mb4;

-- PACS interface tables (which one is used depends on setup 019).

-- HealthHub (M): status 'AP' = approved and unread, 'FN' = read.
CREATE TABLE IF NOT EXISTS `order_table` (
  `id` BIGINT NOT NULL AUTO_INCREMENT,
  `accession_number` VARCHAR(64) NOT NULL DEFAULT '',
  `report` LONGTEXT,
  `approve_date` VARCHAR(8) NOT NULL DEFAULT '',
  `approve_time` VARCHAR(6) NOT NULL DEFAULT '',
  `status` VARCHAR(2) NOT NULL DEFAULT '',
  PRIMARY KEY (`id`)
) DEFAULT CHARSET=utf8mb4;

-- MAROTECH (2): exam date per order.
CREATE TABLE IF NOT EXISTS `orderqueue` (
  `hisorderid` VARCHAR(64) NOT NULL DEFAULT '',
  `examdate` VARCHAR(14) NOT NULL DEFAULT ''
) DEFAULT CHARSET=utf8mb4;

-- CLIT (8) reports and order completion (J).
CREATE TABLE IF NOT EXISTS `mwl` (
  `MWL_KEY` BIGINT NOT NULL AUTO_INCREMENT,
  `ACCESSION_NO` VARCHAR(64) NOT NULL DEFAULT '',
  `SCHEDULED_PROC_STATUS` VARCHAR(4) NOT NULL DEFAULT '',
  `SPECIAL_NEEDS` VARCHAR(1) NOT NULL DEFAULT '',
  `diagnosis` LONGTEXT,
  PRIMARY KEY (`MWL_KEY`)
) DEFAULT CHARSET=utf8mb4;

-- ZettaPACS (G) order completion.
CREATE TABLE IF NOT EXISTS `zettapacs` (
  `ORDER_KEY` BIGINT NOT NULL AUTO_INCREMENT,
  `ACCESSION_NUM` VARCHAR(64) NOT NULL DEFAULT '',
  `ORDER_STATUS` VARCHAR(4) NOT NULL DEFAULT '',
  `EXTENSION1` VARCHAR(1) NOT NULL DEFAULT '',
  PRIMARY KEY (`ORDER_KEY`)
) DEFAULT CHARSET=utf8mb4;

-- ZettaPACS (G) reports: flag 'Y' = new, report_stat 5010/6010 = read.
CREATE TABLE IF NOT EXISTS `zettapacsreport` (
  `report_key` BIGINT NOT NULL AUTO_INCREMENT,
  `accession_num` VARCHAR(64) NOT NULL DEFAULT '',
  `report_text` LONGTEXT,
  `Conclusion` LONGTEXT,
  `read_doc_id` VARCHAR(100) NOT NULL DEFAULT '',
  `read_date` VARCHAR(14) NOT NULL DEFAULT '',
  `ADDCONFIRM_DATE` VARCHAR(14) NOT NULL DEFAULT '',
  `flag` VARCHAR(14) NOT NULL DEFAULT '',
  `report_stat` INT NOT NULL DEFAULT 0,
  PRIMARY KEY (`report_key`)
) DEFAULT CHARSET=utf8mb4;

-- PACSPLUS (1, 5, 6, E, local only for 6): RESSTATUS 'R' = read.
CREATE TABLE IF NOT EXISTS `resresulttab` (
  `AccessNumber` VARCHAR(64) NOT NULL DEFAULT '',
  `patientid` VARCHAR(20) NOT NULL DEFAULT '',
  `RESSTATUS` VARCHAR(1) NOT NULL DEFAULT '',
  `readingcode` VARCHAR(1) NOT NULL DEFAULT '',
  `Result` LONGTEXT,
  `opinion` LONGTEXT,
  `Opinion1` LONGTEXT,
  `Opinion2` LONGTEXT,
  `Opinion3` LONGTEXT,
  `Orderdate` VARCHAR(14) NOT NULL DEFAULT '',
  `studydate` VARCHAR(14) NOT NULL DEFAULT '',
  `PhysicianName` VARCHAR(100) NOT NULL DEFAULT '',
  `PhysicianID` VARCHAR(20) NOT NULL DEFAULT '',
  `ConfirmDate` VARCHAR(14) NOT NULL DEFAULT '',
  `ReadingDate` VARCHAR(14) NOT NULL DEFAULT ''
) DEFAULT CHARSET=utf8mb4;

-- TECHHEIM (4): readflag NULL/0 = new, 1 = read.
CREATE TABLE IF NOT EXISTS `pacs_report` (
  `oID` BIGINT NOT NULL AUTO_INCREMENT,
  `pacsocsbridgekey` VARCHAR(64) NOT NULL DEFAULT '',
  `reporttext` LONGTEXT,
  `timedate` DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  `readingdr` VARCHAR(100) NOT NULL DEFAULT '',
  `status` VARCHAR(1) NOT NULL DEFAULT '',
  `type` VARCHAR(1) NOT NULL DEFAULT '',
  `readflag` INT NULL,
  PRIMARY KEY (`oID`)
) DEFAULT CHARSET=utf8mb4;

-- iView (7): Status '' = new, 'C' = read. UpdateDate is date text that CDate reads.
CREATE TABLE IF NOT EXISTS `iView_Report` (
  `AccessionNumber` VARCHAR(64) NOT NULL DEFAULT '',
  `Reading` LONGTEXT,
  `Conclusion` LONGTEXT,
  `DoctorName` VARCHAR(100) NOT NULL DEFAULT '',
  `UpdateDate` VARCHAR(30) NOT NULL DEFAULT '',
  `Status` VARCHAR(1) NOT NULL DEFAULT ''
) DEFAULT CHARSET=utf8mb4;

-- MEDPAX (D): ORU/UPD rows with result_status F or R, set to E when read.
CREATE TABLE IF NOT EXISTS `rayinterface` (
  `insert_key` BIGINT NOT NULL AUTO_INCREMENT,
  `message_gu` VARCHAR(3) NOT NULL DEFAULT '',
  `event_gu` VARCHAR(3) NOT NULL DEFAULT '',
  `result_status` VARCHAR(1) NOT NULL DEFAULT '',
  `access_id` VARCHAR(64) NOT NULL DEFAULT '',
  `Reading2` LONGTEXT,
  `readymd` VARCHAR(8) NOT NULL DEFAULT '',
  `readtime` VARCHAR(6) NOT NULL DEFAULT '',
  PRIMARY KEY (`insert_key`)
) DEFAULT CHARSET=utf8mb4;

-- RAYPAX (9): rec_stat 'C' = read.
CREATE TABLE IF NOT EXISTS `t_hl_report` (
  `placer_order_number` VARCHAR(64) NOT NULL DEFAULT '',
  `report_string` LONGTEXT,
  `rec_date` DATETIME NULL,
  `rec_stat` VARCHAR(1) NOT NULL DEFAULT ''
) DEFAULT CHARSET=utf8mb4;

-- ZeroPACS (F): readstatus 'R' = read.
CREATE TABLE IF NOT EXISTS `hisreadingtab` (
  `patid` VARCHAR(20) NOT NULL DEFAULT '',
  `accessno` VARCHAR(64) NOT NULL DEFAULT '',
  `Reading1` LONGTEXT,
  `Reading2` LONGTEXT,
  `Reading3` LONGTEXT,
  `Reading4` LONGTEXT,
  `readingdrid` VARCHAR(20) NOT NULL DEFAULT '',
  `readingdate` VARCHAR(14) NOT NULL DEFAULT '',
  `readstatus` VARCHAR(1) NOT NULL DEFAULT '',
  `readstatuspolling` VARCHAR(1) NOT NULL DEFAULT ''
) DEFAULT CHARSET=utf8mb4;

-- EMTech (H): flag 'Y' = new.
CREATE TABLE IF NOT EXISTS `emtechreport` (
  `accessno` VARCHAR(64) NOT NULL DEFAULT '',
  `report` LONGTEXT,
  `recommand` LONGTEXT,
  `finding` LONGTEXT,
  `docid` VARCHAR(20) NOT NULL DEFAULT '',
  `reportdttm` DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  `flag` VARCHAR(14) NOT NULL DEFAULT ''
) DEFAULT CHARSET=utf8mb4;

-- MAROTECH (2): FLAG 'N' + READSTATUS 'C' = new.
CREATE TABLE IF NOT EXISTS `reportqueue` (
  `HISORDERID` VARCHAR(64) NOT NULL DEFAULT '',
  `patid` VARCHAR(20) NOT NULL DEFAULT '',
  `Conclusion` LONGTEXT,
  `ReadText` LONGTEXT,
  `READDR1` VARCHAR(20) NOT NULL DEFAULT '',
  `READSTATUS` VARCHAR(1) NOT NULL DEFAULT '',
  `FLAG` VARCHAR(1) NOT NULL DEFAULT ''
) DEFAULT CHARSET=utf8mb4;

-- INFINITY (3, A, B, C, I, J, L) and TPluse: replica_dttm 'A' = new.
CREATE TABLE IF NOT EXISTS `reportwl` (
  `exam_id` VARCHAR(64) NOT NULL DEFAULT '',
  `Conclusion` LONGTEXT,
  `report_text` LONGTEXT,
  `CREATOR_ID` VARCHAR(50) NOT NULL DEFAULT '',
  `CREATOR_NAME` VARCHAR(100) NOT NULL DEFAULT '',
  `CREATE_DTTM` VARCHAR(14) NOT NULL DEFAULT '',
  `APPROVE_DTTM` VARCHAR(14) NOT NULL DEFAULT '',
  `replica_dttm` VARCHAR(14) NOT NULL DEFAULT ''
) DEFAULT CHARSET=utf8mb4;

-- Uni (K): OUTBOUND_COND 'NEW' = new.
CREATE TABLE IF NOT EXISTS `report_inviz` (
  `ACN_NO` VARCHAR(64) NOT NULL DEFAULT '',
  `READING` LONGTEXT,
  `CONCLUSION` LONGTEXT,
  `APPROVE_DTTM` VARCHAR(14) NOT NULL DEFAULT '',
  `OUTBOUND_COND` VARCHAR(14) NOT NULL DEFAULT ''
) DEFAULT CHARSET=utf8mb4;

-- Per site databases (jinryo<saup>, han<saup>): tables per month <prefix><yyyyMM>.

-- Visits: jr<yyyyMM>.
CREATE TABLE IF NOT EXISTS `jr` (
  `jr_auto` BIGINT NOT NULL AUTO_INCREMENT,
  `jr_chart` VARCHAR(20) NOT NULL DEFAULT '',
  `jr_ymd` VARCHAR(8) NOT NULL DEFAULT '',
  `jr_time` VARCHAR(8) NOT NULL DEFAULT '',
  `jr_weibgu` VARCHAR(1) NOT NULL DEFAULT '',
  PRIMARY KEY (`jr_auto`)
) DEFAULT CHARSET=utf8mb4;

-- Orders: jy<yyyyMM>.
CREATE TABLE IF NOT EXISTS `jy` (
  `jy_auto` BIGINT NOT NULL AUTO_INCREMENT,
  `jy_mcauto` BIGINT NOT NULL DEFAULT 0,
  `jy_ymd` VARCHAR(8) NOT NULL DEFAULT '',
  `jy_dc` VARCHAR(1) NOT NULL DEFAULT '',
  `jy_gschk` VARCHAR(1) NOT NULL DEFAULT '',
  PRIMARY KEY (`jy_auto`)
) DEFAULT CHARSET=utf8mb4;

-- js<yyyyMM> (only touched by the maintenance jobs, no column is named by the code).
CREATE TABLE IF NOT EXISTS `js` (
  `js_auto` BIGINT NOT NULL AUTO_INCREMENT,
  `js_chart` VARCHAR(20) NOT NULL DEFAULT '',
  `js_ymd` VARCHAR(8) NOT NULL DEFAULT '',
  PRIMARY KEY (`js_auto`)
) DEFAULT CHARSET=utf8mb4;

-- jn<yyyyMM> (only touched by the maintenance jobs, no column is named by the code).
CREATE TABLE IF NOT EXISTS `jn` (
  `jn_auto` BIGINT NOT NULL AUTO_INCREMENT,
  `jn_chart` VARCHAR(20) NOT NULL DEFAULT '',
  `jn_ymd` VARCHAR(8) NOT NULL DEFAULT '',
  PRIMARY KEY (`jn_auto`)
) DEFAULT CHARSET=utf8mb4;

-- jc<yyyyMM> (only touched by the maintenance jobs, no column is named by the code).
CREATE TABLE IF NOT EXISTS `jc` (
  `jc_auto` BIGINT NOT NULL AUTO_INCREMENT,
  `jc_chart` VARCHAR(20) NOT NULL DEFAULT '',
  `jc_ymd` VARCHAR(8) NOT NULL DEFAULT '',
  PRIMARY KEY (`jc_auto`)
) DEFAULT CHARSET=utf8mb4;

-- kb<yyyyMM> (only touched by the maintenance jobs, no column is named by the code).
CREATE TABLE IF NOT EXISTS `kb` (
  `kb_auto` BIGINT NOT NULL AUTO_INCREMENT,
  `kb_chart` VARCHAR(20) NOT NULL DEFAULT '',
  `kb_ymd` VARCHAR(8) NOT NULL DEFAULT '',
  PRIMARY KEY (`kb_auto`)
) DEFAULT CHARSET=utf8mb4;

-- ji<yyyyMM> (only touched by the maintenance jobs, no column is named by the code).
CREATE TABLE IF NOT EXISTS `ji` (
  `ji_auto` BIGINT NOT NULL AUTO_INCREMENT,
  `ji_chart` VARCHAR(20) NOT NULL DEFAULT '',
  `ji_ymd` VARCHAR(8) NOT NULL DEFAULT '',
  PRIMARY KEY (`ji_auto`)
) DEFAULT CHARSET=utf8mb4;

-- sy<yyyyMM> (only touched by the maintenance jobs, no column is named by the code).
CREATE TABLE IF NOT EXISTS `sy` (
  `sy_auto` BIGINT NOT NULL AUTO_INCREMENT,
  `sy_chart` VARCHAR(20) NOT NULL DEFAULT '',
  `sy_ymd` VARCHAR(8) NOT NULL DEFAULT '',
  PRIMARY KEY (`sy_auto`)
) DEFAULT CHARSET=utf8mb4;

-- Vendor server database (cpm): created there by TableCreate(con, "", "cpm", "pdsstatus").

-- Narcotics lookup program status per institution, computer and site.
CREATE TABLE IF NOT EXISTS `pdsstatus` (
  `pds_yoyangkiho` VARCHAR(10) NOT NULL DEFAULT '',
  `pds_computer` VARCHAR(100) NOT NULL DEFAULT '',
  `pds_sangho` VARCHAR(100) NOT NULL DEFAULT '',
  `pds_saup` VARCHAR(2) NOT NULL DEFAULT '',
  `pds_install` VARCHAR(1) NOT NULL DEFAULT '',
  `pds_status` VARCHAR(1) NOT NULL DEFAULT '',
  `pds_chkdatetime` VARCHAR(14) NOT NULL DEFAULT '',
  `pds_etc1` VARCHAR(50) NOT NULL DEFAULT '',
  `pds_etc2` VARCHAR(50) NOT NULL DEFAULT '',
  `pds_etc3` VARCHAR(50) NOT NULL DEFAULT '',
  PRIMARY KEY (`pds_yoyangkiho`, `pds_computer`, `pds_saup`)
) DEFAULT CHARSET=utf8mb4;
