/*
 * Stand-in for the engine's GPU support libraries in "CSW DLLs\64-Bit" (gpuapi_DeploymentStub.dll,
 * gpuapi_multigpucontrol.dll), which the deploy dialog (frmDPDeployProduction) copies beside a
 * deployed definition. There is no GPU here and the stand-in engine (cswnet.c) loads no GPU
 * library, so this library exports nothing; it exists so the deployment finds and copies it.
 */
typedef int no_gpu_support;
