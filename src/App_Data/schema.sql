-- Agent Mapping: support agents, agent groups and which agents belong to which group.
-- Agents and groups are kept by other parts of the CRM; the Agent Mapping page keeps the mapping.
CREATE TABLE IF NOT EXISTS crm_agents (
    us_code  varchar(20)  PRIMARY KEY,
    usc_name varchar(100) NOT NULL
);

CREATE TABLE IF NOT EXISTS crm_agent_groups (
    sg_code  integer      PRIMARY KEY,
    sgc_desc varchar(100) NOT NULL
);

CREATE TABLE IF NOT EXISTS crm_agent_mapping (
    sg_code integer     NOT NULL REFERENCES crm_agent_groups,
    us_code varchar(20) NOT NULL REFERENCES crm_agents,
    PRIMARY KEY (sg_code, us_code)
);
