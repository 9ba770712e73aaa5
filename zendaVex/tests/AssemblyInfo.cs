// The two EF contexts load the MySQL provider configuration; under Mono that load is not safe from
// two test classes at once, so the classes run one after another.
[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]
