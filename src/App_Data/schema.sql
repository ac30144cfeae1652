-- Tables the advance entry screen reads and writes (PostgreSQL).
CREATE TABLE hospital (mh_code varchar(2) PRIMARY KEY, mhc_name varchar(100), mhn_decimal int NOT NULL DEFAULT 2,
  mhc_usercashshift char(1) NOT NULL DEFAULT 'N', mhc_digitalbill char(1) NOT NULL DEFAULT 'N',
  hon_fmonth int NOT NULL DEFAULT 4, mhc_webimagepath varchar(200), mhn_cashlimit numeric(14,2));
CREATE TABLE patient (pt_no varchar(10) PRIMARY KEY, mh_code varchar(2), sac_alias varchar(10), ptc_ptname varchar(100),
  ptc_sex char(1), ptn_yearage int, ptn_monthage int, ptn_dayage int, ptc_loadd1 varchar(60), ptc_loadd2 varchar(60),
  ptc_loadd3 varchar(60), ptc_loadd4 varchar(60), ptc_mobile varchar(15), ptc_patientimagename varchar(100),
  ptd_death timestamp, ptc_stop char(1), ptc_stopmsg varchar(200));
CREATE TABLE ip_admission (ip_no varchar(12) PRIMARY KEY, pt_no varchar(10), mh_code varchar(2), ipd_admit timestamp, ipd_discharge timestamp);
CREATE TABLE outlet (ou_code varchar(10) PRIMARY KEY, mh_code varchar(2), ouc_type varchar(3));
CREATE TABLE bank (bkc_code varchar(10) PRIMARY KEY, bkc_desc varchar(60));
CREATE TABLE bank_paytype (bp_code varchar(10) PRIMARY KEY, bpc_paytypes varchar(60), bpc_transtype char(1));
CREATE TABLE swipe_machine (sw_code varchar(10) PRIMARY KEY, swc_desc varchar(60), bkc_code varchar(10));
CREATE TABLE discount_authority (da_code varchar(10), dac_desc varchar(60), us_code varchar(10));
CREATE TABLE mandatory_field (mdc_screen varchar(30), mdc_field varchar(30));
CREATE TABLE user_menu (mh_code varchar(2), us_code varchar(10), cmenu_module varchar(10), cmenu_uniqueid varchar(40));
CREATE TABLE user_rights (mh_code varchar(2), us_code varchar(10), ur_module varchar(10), cmenu_uniqueid varchar(40),
  ur_add boolean NOT NULL, ur_edit boolean NOT NULL, ur_delete boolean NOT NULL);
CREATE TABLE user_shift (mh_code varchar(2), us_code varchar(10), ush_start timestamp NOT NULL, ush_end timestamp);
CREATE TABLE cash_close (cc_module varchar(2), cn_code varchar(10), us_code varchar(10), ccd_closedat timestamp NOT NULL);
CREATE TABLE advance (ar_slno varchar(12) PRIMARY KEY, mh_code varchar(2), pt_no varchar(10), ar_no varchar(12), ard_date timestamp,
  arc_finyear varchar(6), arc_type char(1), arn_amount numeric(14,2), arn_cash numeric(14,2), arn_cheque numeric(14,2),
  arn_card numeric(14,2), arn_refund numeric(14,2) NOT NULL DEFAULT 0, ard_settled numeric(14,2) NOT NULL DEFAULT 0,
  arc_chequno varchar(15), arc_cheqdate date, arc_ref varchar(30), opc_banktranstype char(1), bp_code varchar(10),
  bkc_code varchar(10), arc_bank varchar(30), opc_cardno varchar(4), opc_cardname varchar(30), opc_cardappcode varchar(50),
  opd_expdate date, arc_swbkcode varchar(10), sw_code varchar(10), arc_description varchar(60), us_code varchar(10),
  cn_code varchar(10), bl_code varchar(10), ou_code varchar(10), opc_ipcncode varchar(10), opc_blcncode varchar(10),
  opc_phcncode varchar(10), ip_no varchar(12), opc_op char(1), opc_ip char(1), opc_bill char(1), opc_pharm char(1),
  opc_other char(1), arc_machine varchar(50), arc_modulefrom varchar(60), arc_ccauthcode varchar(10), arc_cancel char(1),
  arc_canremarks varchar(100), arc_canuscode varchar(10));
CREATE TABLE applog (apc_module varchar(10), apc_docno varchar(12), apd_docdate timestamp, apc_type varchar(20),
  apc_before varchar(60), apc_action char(1), apc_after varchar(60), pt_no varchar(10), us_code varchar(10),
  apc_reason varchar(200), created_us_code varchar(10), apc_mhcode varchar(2), apc_machine varchar(50),
  apc_osuser varchar(50), apc_modulefrom varchar(60), apd_created timestamp NOT NULL DEFAULT now());
