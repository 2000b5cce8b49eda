CREATE TABLE IF NOT EXISTS central_line_patients (
    pt_no varchar(20) NOT NULL,
    ip_no varchar(20) NOT NULL,
    call_from varchar(20) NOT NULL,
    serial_no integer NOT NULL,
    insert_date timestamp NOT NULL,
    removal_date timestamp NULL,
    cancelled varchar(1) NOT NULL DEFAULT '0',
    mh_code varchar(20) NULL,
    us_code varchar(20) NULL,
    do_code varchar(20) NULL,
    PRIMARY KEY (pt_no, ip_no, call_from, serial_no)
);
