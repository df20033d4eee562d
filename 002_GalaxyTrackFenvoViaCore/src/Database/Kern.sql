-- Kern database: customer account holds, read by the service as [Kern].dbo.AR_Customer from the
-- Sage 500 connection (a hold flag of 1 puts the order on hold).

CREATE TABLE dbo.AR_Customer (
    u_CUSTID INT NOT NULL,
    u_XACCT_APOnHold INT NOT NULL DEFAULT (0),
    u_XACCT_ARPayHold INT NOT NULL DEFAULT (0),
    u_XACCT_INVOnHold INT NOT NULL DEFAULT (0)
)
GO
