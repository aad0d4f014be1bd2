-- Tables that the Dietary Billing screen reads and writes.
CREATE TABLE patient (pt_no varchar(12) PRIMARY KEY, ptc_ptname varchar(60) NOT NULL);
CREATE TABLE admission (ip_no varchar(12) PRIMARY KEY, pt_no varchar(12) NOT NULL REFERENCES patient,
    ipd_date timestamp NOT NULL DEFAULT now(), ipd_disdate timestamp);
CREATE TABLE staffcategory (sc_code varchar(5) PRIMARY KEY, scc_desc varchar(40) NOT NULL);
CREATE TABLE customer (cu_code varchar(5) PRIMARY KEY, cuc_name varchar(60) NOT NULL UNIQUE);
CREATE TABLE staff (st_code varchar(8) PRIMARY KEY, em_code varchar(5) NOT NULL UNIQUE, stc_name varchar(40) NOT NULL,
    stc_alias varchar(5), sc_code varchar(5) NOT NULL REFERENCES staffcategory, cu_code varchar(5) REFERENCES customer);
CREATE TABLE fooditem (fi_code varchar(8) PRIMARY KEY, fic_name varchar(60) NOT NULL,
    fin_rate numeric(10,2) NOT NULL, fin_iprate numeric(10,2));
CREATE TABLE staffrate (fi_code varchar(8) REFERENCES fooditem, sc_code varchar(5) REFERENCES staffcategory,
    fin_rate numeric(10,2) NOT NULL, PRIMARY KEY (fi_code, sc_code));
CREATE TABLE users (us_code varchar(8) PRIMARY KEY, usc_name varchar(40) NOT NULL);
CREATE TABLE usermenu (ho_code varchar(5), us_code varchar(8) REFERENCES users, cmenu_module varchar(5),
    cmenu_type varchar(2), cmenu_uniqueid varchar(30), PRIMARY KEY (ho_code, us_code, cmenu_module, cmenu_type, cmenu_uniqueid));
CREATE TABLE canparam (ou_code varchar(5) PRIMARY KEY, cnn_editrate char(1) NOT NULL DEFAULT 'N');
-- cmc_collected: 'Y' once the cashier has collected the bill's cash; such a bill is no longer cancelled.
CREATE TABLE canbillmast (cmc_slno serial PRIMARY KEY, cm_no varchar(10) NOT NULL, cmd_date timestamp NOT NULL,
    cmc_type char(1) NOT NULL, cmc_cacr char(1) NOT NULL, pt_no varchar(12), em_code varchar(5), cmc_name varchar(60),
    st_code varchar(8), ip_no varchar(12), cu_code varchar(5), sc_code varchar(5), ou_code varchar(5),
    cmn_gross numeric(12,2) NOT NULL, cmn_discount numeric(12,2) NOT NULL, cmn_netamt numeric(12,2) NOT NULL,
    cmc_cancel char(1) NOT NULL DEFAULT 'N', cmc_collected char(1) NOT NULL DEFAULT 'N', us_code varchar(8) REFERENCES users);
CREATE TABLE canbilldetl (cmc_slno integer REFERENCES canbillmast, cdn_slno integer, fi_code varchar(8) NOT NULL REFERENCES fooditem,
    cdn_qty numeric(10,2) NOT NULL, cdn_rate numeric(10,2) NOT NULL, cdn_disper numeric(6,2) NOT NULL DEFAULT 0,
    cdn_disamt numeric(10,2) NOT NULL DEFAULT 0, PRIMARY KEY (cmc_slno, cdn_slno));
-- Diet markings are made by the Diet Marking screen; dietmarkbill records those that a bill has paid for.
CREATE TABLE dietmark (dm_slno varchar(10) PRIMARY KEY, pt_no varchar(12) REFERENCES patient, ip_no varchar(12) REFERENCES admission,
    rc_code varchar(5), bd_code varchar(8), dmc_suptime varchar(5), cs_code varchar(5), dmc_consumetype varchar(5),
    dmd_date date, dt_code varchar(5));
CREATE TABLE dietmarkdetl (dm_slno varchar(10) REFERENCES dietmark, fi_code varchar(8) REFERENCES fooditem,
    dmn_qty numeric(10,2) NOT NULL, PRIMARY KEY (dm_slno, fi_code));
CREATE TABLE dietmarkbill (dm_slno varchar(10), rc_code varchar(5), bd_code varchar(8), dmc_suptime varchar(5), cs_code varchar(5),
    dmc_consumetype varchar(5), dmd_date date, dt_code varchar(5), ip_no varchar(12), pt_no varchar(12), pt_name varchar(60),
    ou_code varchar(5), ho_code varchar(5), dmd_billed timestamp NOT NULL DEFAULT now());
-- The bill search's condition compares to_date(cmd_date), the date of a timestamp.
CREATE FUNCTION to_date(timestamp) RETURNS date LANGUAGE sql IMMUTABLE AS 'SELECT $1::date';
