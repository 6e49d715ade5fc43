-- Stand-in for the clinic's database, for a try of the start: the databases and tables that
-- sybeRix reads and a few rows for 2026-12-15. Branch 1 reads jinryo1, branch 2 is Hanbang and
-- reads mis2; jr_jumin is encrypted with the key of src/sybeRix.xml.
DROP DATABASE IF EXISTS hcsdb;
CREATE DATABASE hcsdb;
CREATE TABLE hcsdb.doctor (doctor_saup VARCHAR(2), doctor_ymd VARCHAR(8), doctor_jungji VARCHAR(8) DEFAULT '');
INSERT INTO hcsdb.doctor VALUES ('1', '20200101', ''), ('2', '20230301', ''), ('3', '20200101', '20241231');
CREATE TABLE hcsdb.yakga (ya_code VARCHAR(20), ya_ymd VARCHAR(8), ya_danga DOUBLE);
INSERT INTO hcsdb.yakga VALUES ('A100', '20250101', 120), ('A100', '20261201', 130), ('B200', '20250101', 480);

DROP DATABASE IF EXISTS jinryo1;
CREATE DATABASE jinryo1;
CREATE TABLE jinryo1.jr202612 (jr_auto BIGINT, jr_saup VARCHAR(2), jr_chart VARCHAR(10), jr_ymd VARCHAR(8), jr_time VARCHAR(4),
  jr_yuhyung VARCHAR(2), jr_bohungubun VARCHAR(2), jr_dc VARCHAR(1), jr_suname VARCHAR(40), jr_jumin VARBINARY(64),
  jr_skkwamok VARCHAR(4), jr_skcode VARCHAR(10), jr_weibgu VARCHAR(1));
CREATE TABLE jinryo1.jc202612 (jc_jrauto BIGINT, jc_seq INT, jc_yscode VARCHAR(20), jc_ycode VARCHAR(20), jc_ysmyung VARCHAR(100),
  jc_hcode VARCHAR(20), jc_mcode VARCHAR(20), jc_gasan VARCHAR(2), jc_htoyak DOUBLE, jc_haesu INT, jc_chongto INT,
  jc_danga DOUBLE, jc_outmed VARCHAR(1), jc_chamgo VARCHAR(100), jc_gyobu INT);
INSERT INTO jinryo1.jr202612 VALUES
  (101, '1', '000123', '20261215', '0930', '04', '10', '0', 'Kim Minsu', AES_ENCRYPT('4801011234567', 'sybeRix-jumin-key'), '01', 'J00', '1'),
  (102, '1', '000456', '20261215', '1010', '05', '21', '1', 'Lee Jiwon', AES_ENCRYPT('5203152345678', 'sybeRix-jumin-key'), '01', 'M54', '0'),
  (103, '1', '000789', '20261215', '1100', '04', '40', '0', 'Park Sora', AES_ENCRYPT('6107213456789', 'sybeRix-jumin-key'), '01', 'K29', '0');
INSERT INTO jinryo1.jc202612 VALUES
  (101, 1, 'AA154', 'AA154', 'Follow-up visit', 'AA154', '', '', 1, 1, 1, 11500, '0', '', 0),
  (101, 2, 'A100', 'A100', 'Cold tablets', '', '', '', 1, 3, 5, 130, '1', '', 12),
  (102, 1, 'AA154', 'AA154', 'Follow-up visit', 'AA154', '', '', 1, 1, 1, 11500, '0', '', 0),
  (103, 1, 'AA154', 'AA154', 'Follow-up visit', 'AA154', '', '', 1, 1, 1, 11500, '0', '', 0);

DROP DATABASE IF EXISTS mis2;
CREATE DATABASE mis2;
CREATE TABLE mis2.jr202612 LIKE jinryo1.jr202612;
CREATE TABLE mis2.jc202612 LIKE jinryo1.jc202612;
INSERT INTO mis2.jr202612 VALUES
  (201, '2', '000321', '20261215', '1400', '05', '30', '0', 'Choi Yuna', AES_ENCRYPT('5511304567890', 'sybeRix-jumin-key'), '80', 'U20', '0');
INSERT INTO mis2.jc202612 VALUES
  (201, 1, '40011', '40011', 'Acupuncture', '40011', '', '', 1, 1, 1, 3900, '0', 'needles', 0),
  (201, 2, 'B200', 'B200', 'Herbal extract', '', '', '', 2, 2, 7, 480, '1', '', 3);
